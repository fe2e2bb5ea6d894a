' Fills a LookUpEdit with the values of an enum type. The enum is turned into EnumWrapper items,
' shown by their spaced-string member and keyed by their enum-value member, then passed to
' LookupBuilder.
Imports System
Imports DevExpress.XtraEditors
Imports CR

Namespace NewStuff
    Public Class EnumLookupBuilder

        Private Shared Function CreateEnumWrapperLD(Of t)() As EditorBuilder.ListData
            Dim ld As EditorBuilder.ListData = New EditorBuilder.ListData()
            ld.Lst = EnumWrapper.CreateListFromEnum(GetType(t))
            ld.DisplayMember = EnumWrapper.prop.SpacedString
            ld.ValueMember = EnumWrapper.prop.EnumValue

            Return ld
        End Function

        Public Shared Sub UpdateLookup(Of t)(ByVal rel As LookUpEdit, Optional ByVal defaultval As t = Nothing)
            ' The first value is never preselected here, so EditValue changes only through
            ' defaultval.
            LookupBuilder.UpdateLookupFromld(EnumLookupBuilder.CreateEnumWrapperLD(Of t)(), rel)
            If defaultval IsNot Nothing Then rel.EditValue = defaultval
        End Sub
    End Class
End Namespace
