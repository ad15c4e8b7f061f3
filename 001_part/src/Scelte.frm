FIELD parametro TYPE TEXTBOX & COMMENT "Filtro" ;
FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 10 ;

SCREEN "Scelta" {
[PARAMETRO                                    ]
[GRIGLIA                                      ]
}
