FIELD Documenti TYPE DATAGRIDVIEW & READONLY & LINES 6 ;
FIELD bAggiungi TYPE BUTTON & TEXT "Aggiungi" ;
FIELD bTogli TYPE BUTTON & TEXT "Togli" ;
FIELD Annotazioni TYPE TEXTBOX & COMMENT "Annotazioni" ;
FIELD IDCategoria TYPE TEXTBOX & READONLY & COMMENT "ID categoria" ;
FIELD Categoria TYPE TEXTBOX & NOTEMPTY & COMMENT "Categoria: scegli dalla lista o scrivine una nuova" ;
FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 5 ;
FIELD bSalva TYPE BUTTON & TEXT "Archivia" ;

SCREEN "Archivia documenti" {
[DOCUMENTI                                         ]





[BAGGIUNGI ] [BTOGLI    ]
[ANNOTAZIONI                                       ]
[IDCATEGORIA] [CATEGORIA                           ]
[GRIGLIA                                           ]




[BSALVA    ]
}
