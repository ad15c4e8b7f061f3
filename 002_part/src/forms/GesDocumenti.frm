FIELD bRichiama TYPE BUTTON & TEXT "Richiama" ;
FIELD bRichiama2 TYPE BUTTON & TEXT "Richiama o elimina multipli" ;
FIELD bArchivia TYPE BUTTON & TEXT "Archivia" ;
FIELD bArchivia2 TYPE BUTTON & TEXT "Archivia multipli" ;

SCREEN "Documenti" {
[BRICHIAMA                ] [BRICHIAMA2               ]
[BARCHIVIA                ] [BARCHIVIA2               ]
}
