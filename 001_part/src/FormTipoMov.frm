FIELD CodiceMov TYPE TEXTBOX & NOTEMPTY & COMMENT "Codice" ;
FIELD DesMovimento TYPE TEXTBOX & COMMENT "Descrizione" ;
FIELD TM TYPE TEXTBOX & COMMENT "Tipo" ;
FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 8 ;
FIELD bSalva TYPE BUTTON & TEXT "Salva" ;
FIELD bCancella TYPE BUTTON & TEXT "Elimina" ;
FIELD bPulisci TYPE BUTTON & TEXT "Pulisci" ;

SCREEN "Tipi Movimento" {
[CODICEMOV ] [DESMOVIMENTO            ] [TM        ]
[GRIGLIA                                           ]







[BSALVA    ] [BCANCELLA ] [BPULISCI  ]
}
