FIELD CopiaIn TYPE TEXTBOX & ALLOWED DIRECTORY & COMMENT "Cartella in cui copiare (doppio clic per sceglierla)" ;
FIELD bOk TYPE BUTTON & TEXT "Ok" ;

SCREEN "Copia in" {
[COPIAIN                                 ]
[BOK       ]
}
