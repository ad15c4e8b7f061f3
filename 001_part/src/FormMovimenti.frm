FIELD ID TYPE TEXTBOX & READONLY & COMMENT "ID" ;
FIELD Progressivo TYPE TEXTBOX & READONLY & COMMENT "Progressivo" ;
FIELD DataMov TYPE TEXTBOX & COMMENT "Data" ;
FIELD Codice TYPE TEXTBOX & NOTEMPTY & COMMENT "Codice anagrafico (F8 cerca)" ;
FIELD DesAnagrafico TYPE TEXTBOX & READONLY & COMMENT "Anagrafico" ;
FIELD CodiceMov TYPE TEXTBOX & NOTEMPTY & COMMENT "Tipo movimento (F8 cerca)" ;
FIELD DesMovimento TYPE TEXTBOX & READONLY & COMMENT "Movimento" ;
FIELD Qta TYPE TEXTBOX & COMMENT "Quantita" ;
FIELD Appunti TYPE TEXTBOX & COMMENT "Appunti" ;
FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 8 ;
FIELD bSalva TYPE BUTTON & TEXT "Salva" ;
FIELD bCancella TYPE BUTTON & TEXT "Elimina" ;
FIELD bPulisci TYPE BUTTON & TEXT "Pulisci" ;

SCREEN "Movimenti" {
[ID    ] [PROGRESSIVO] [DATAMOV   ]
[CODICE    ] [DESANAGRAFICO                         ]
[CODICEMOV ] [DESMOVIMENTO                          ] [QTA       ]
[APPUNTI                                                         ]
[GRIGLIA                                                         ]







[BSALVA    ] [BCANCELLA ] [BPULISCI  ]
}
