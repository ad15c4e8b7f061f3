FIELD PercorsoOrginale TYPE TEXTBOX & ALLOWED FILE & NOTEMPTY & COMMENT "File (doppio clic per sceglierlo)" ;
FIELD bOk TYPE BUTTON & TEXT "Ok" ;

SCREEN "Scegli il file" {
[PERCORSOORGINALE                        ]
[BOK       ]
}
