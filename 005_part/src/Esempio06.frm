FIELD ID TYPE TEXTBOX & READONLY & COMMENT "ID" ;
FIELD Codice TYPE TEXTBOX & COMMENT "Codice" ;
FIELD Cognome TYPE TEXTBOX & COMMENT "Cognome" ;
FIELD Nome TYPE TEXTBOX & COMMENT "Nome" ;
FIELD Note TYPE TEXTBOX & COMMENT "Note" ;
FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 8 ;
FIELD bOk TYPE BUTTON & TEXT "OK" ;
FIELD bPulisci TYPE BUTTON & TEXT "Pulisci" ;
FIELD bCanc TYPE BUTTON & TEXT "Cancella" ;

SCREEN "Anagrafica" {
[ID    ] [CODICE    ] [COGNOME                 ] [NOME                    ]
[NOTE                                                                    ]
[GRIGLIA                                                                 ]







[BOK       ] [BPULISCI  ] [BCANC     ]
}
