FIELD griglia TYPE DATAGRIDVIEW & LINES 10 ;
FIELD bRichiama TYPE BUTTON & TEXT "Richiama" ;
FIELD bElimina TYPE BUTTON & TEXT "Elimina" ;

SCREEN "Documenti del cliente" {
[GRIGLIA                                                    ]









[BRICHIAMA ] [BELIMINA  ]
}
