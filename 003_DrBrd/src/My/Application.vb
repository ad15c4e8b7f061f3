Namespace My

End Namespace
