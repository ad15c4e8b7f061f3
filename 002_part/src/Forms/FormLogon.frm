FIELD iUtente TYPE TEXTBOX & COMMENT "Utente" ;
FIELD iPassword TYPE TEXTBOX & PASSWORD & COMMENT "Password: Invio per entrare, Esc per uscire" ;

SCREEN "Accesso" {
[IUTENTE             ]
[IPASSWORD           ]
}
