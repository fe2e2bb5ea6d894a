''' <summary>
''' Declares the FrmRibbon class; this declaration adds no members.
''' </summary>
Class FrmRibbon

End Class
