FIELD lv TYPE LISTVIEW & KEYFIELD ID & TEXTFIELD Titolo & LINES 8 ;
FIELD lvrc TYPE LISTVIEW & LINKEDTO lv & LINES 8 ;
FIELD bRichiama TYPE BUTTON & TEXT "Richiama" ;

SCREEN "Richiama documenti" {
[LV                       ] [LVRC                     ]







[BRICHIAMA ]
}
