FIELD griglia TYPE DATAGRIDVIEW & READONLY & LINES 12 ;
FIELD bNuovo TYPE BUTTON & TEXT "Nuovo" ;
FIELD bModifica TYPE BUTTON & TEXT "Modifica" ;
FIELD bCancella TYPE BUTTON & TEXT "Elimina" ;
FIELD bDocumenti TYPE BUTTON & TEXT "Documenti" ;

SCREEN "Anagrafica" {
[GRIGLIA                                                    ]











[BNUOVO    ] [BMODIFICA ] [BCANCELLA ] [BDOCUMENTI]
}
