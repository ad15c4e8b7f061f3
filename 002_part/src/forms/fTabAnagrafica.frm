FIELD ID TYPE TEXTBOX & READONLY & COMMENT "ID" ;
FIELD PF TYPE TEXTBOX & COMMENT "Persona fisica (S/N)" ;
FIELD PI TYPE TEXTBOX & COMMENT "Partita IVA" ;
FIELD CodFisc TYPE TEXTBOX & COMMENT "Codice fiscale" ;
FIELD RagioneSociale TYPE TEXTBOX & COMMENT "Ragione sociale" ;
FIELD Cognome TYPE TEXTBOX & COMMENT "Cognome" ;
FIELD Nome TYPE TEXTBOX & COMMENT "Nome" ;
FIELD SX TYPE TEXTBOX & COMMENT "Sesso (M/F)" ;
FIELD DataNasc TYPE TEXTBOX & COMMENT "Data di nascita" ;
FIELD Indirizzo TYPE TEXTBOX & COMMENT "Indirizzo" ;
FIELD Cap TYPE TEXTBOX & COMMENT "CAP" ;
FIELD Paese TYPE TEXTBOX & COMMENT "Paese" ;
FIELD Citta TYPE TEXTBOX & COMMENT "Citta" ;
FIELD Tel1 TYPE TEXTBOX & COMMENT "Telefono" ;
FIELD Tel2 TYPE TEXTBOX & COMMENT "Telefono 2" ;
FIELD TelCell TYPE TEXTBOX & COMMENT "Cellulare" ;
FIELD Fax TYPE TEXTBOX & COMMENT "Fax" ;
FIELD EMail TYPE TEXTBOX & COMMENT "E-mail" ;
FIELD EMailPEC TYPE TEXTBOX & COMMENT "PEC" ;
FIELD Annotazioni TYPE TEXTBOX & COMMENT "Annotazioni" ;
FIELD bSalva TYPE BUTTON & TEXT "Salva" ;

SCREEN "Cliente" {
[ID    ] [PF] [PI              ] [CODFISC               ]
[RAGIONESOCIALE                                         ]
[COGNOME                   ] [NOME                      ]
[SX] [DATANASC  ]
[INDIRIZZO                                              ]
[CAP     ] [PAESE                ] [CITTA               ]
[TEL1            ] [TEL2            ] [TELCELL          ]
[FAX             ] [EMAIL           ] [EMAILPEC         ]
[ANNOTAZIONI                                            ]
[BSALVA    ]
}
