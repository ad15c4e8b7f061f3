FIELD PercorsoOriginale TYPE TEXTBOX & ALLOWED FILE & NOTEMPTY & COMMENT "File da archiviare (doppio clic per sceglierlo)" ;
FIELD Titolo TYPE TEXTBOX & COMMENT "Titolo" ;
FIELD Annotazioni TYPE TEXTBOX & COMMENT "Annotazioni" ;
FIELD IDCategoria TYPE TEXTBOX & READONLY & COMMENT "ID categoria" ;
FIELD Categoria TYPE TEXTBOX & NOTEMPTY & COMMENT "Categoria: scegli dalla lista o scrivine una nuova" ;
FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 5 ;
FIELD bSalva TYPE BUTTON & TEXT "Archivia" ;

SCREEN "Archivia documento" {
[PERCORSOORIGINALE                                 ]
[TITOLO                                            ]
[ANNOTAZIONI                                       ]
[IDCATEGORIA] [CATEGORIA                           ]
[GRIGLIA                                           ]




[BSALVA    ]
}
