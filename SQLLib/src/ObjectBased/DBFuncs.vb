Namespace ObjectBased
''' <summary>
''' Data access for the Bpobject family through an IBPSQLService, as SQLService(Of t) is for SqlObject.
''' </summary>
Public Class DBFuncs
    Protected srv As IBPSQLService

    Public Sub New()
    End Sub

    Public Sub New(srv As IBPSQLService)
        Me.srv = srv
    End Sub

    ''' <summary>
    ''' Empty by default. Subclasses add joins or filters used by Getall and GetDictAll.
    ''' </summary>
    Protected Overridable Sub AddToGetAll(qu As Bpobject.BPQuery)
    End Sub

    ''' <summary>
    ''' Every record of t keyed by primary key; Nothing when the connection fails.
    ''' </summary>
    Public Function GetDictAll(Of t As {Bpobject, New})() As Dictionary(Of Object, t)
        Dim qu = Bpobject.BPQuery.GetNewSelectquery(Of t)()
        AddToGetAll(qu.GetMe)
        Return qu.GetDictFromQuery(Of t)(srv)
    End Function

    ''' <summary>
    ''' Inserts when ShouldInsert, else updates by key; sprops limits the columns written (Nothing: all).
    ''' A key the database generates (IncludePKInInsert False) comes back as the new PrimaryKey.
    ''' </summary>
    Public Function SaveObject(obj As Bpobject, Optional sprops As IEnumerable(Of Bpobject.BuilderProp) = Nothing) As Boolean
        If obj.ShouldInsert Then
            Dim cmd = obj.PropHolder.GetInsertcommand(obj, sprops)
            If obj.IncludePKInInsert Then
                srv.ExecuteCommand(cmd)
            Else
                obj.PrimaryKey = srv.ExecuteScalar(cmd)
            End If
        Else
            srv.ExecuteCommand(obj.PropHolder.GetUpdateSavecommand(obj, sprops))
        End If
        Return True
    End Function
End Class
End Namespace
