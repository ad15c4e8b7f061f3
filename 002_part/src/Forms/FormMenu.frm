FIELD oMenu TYPE TREEVIEW & LINES 16 ;

SCREEN "Menu" {
[OMENU                        ]
}
