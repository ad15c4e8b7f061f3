FIELD Codice TYPE TEXTBOX & NOTEMPTY & COMMENT "Codice" ;
FIELD Cognome TYPE TEXTBOX & COMMENT "Cognome" ;
FIELD Nome TYPE TEXTBOX & COMMENT "Nome" ;
FIELD DataNasc TYPE TEXTBOX & NOTEMPTY & COMMENT "Data di nascita" ;
FIELD Indirizzo TYPE TEXTBOX & COMMENT "Indirizzo" ;
FIELD Telefono TYPE TEXTBOX & COMMENT "Telefono" ;
FIELD Appunti TYPE TEXTBOX & COMMENT "Appunti" ;
FIELD V TYPE TEXTBOX & TEXT "Valido" ;
FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 8 ;
FIELD bSalva TYPE BUTTON & TEXT "Salva" ;
FIELD bCancella TYPE BUTTON & TEXT "Elimina" ;
FIELD bPulisci TYPE BUTTON & TEXT "Pulisci" ;

SCREEN "Anagrafica" {
[CODICE    ] [COGNOME                 ] [NOME                    ]
[DATANASC  ] [INDIRIZZO               ] [TELEFONO      ] [V      ]
[APPUNTI                                                         ]
[GRIGLIA                                                         ]







[BSALVA    ] [BCANCELLA ] [BPULISCI  ]
}
