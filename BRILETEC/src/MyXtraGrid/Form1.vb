' Builds the form's sample data: fifty Customer records held in a BindingList.
Imports System.ComponentModel

Namespace MyXtraGrid
    Partial Public Class Form1

        Private customers As BindingList(Of Customer)

        Public Sub New()
            InitializeComponent()
            FillGridDataSource()
        End Sub

        Private Sub FillGridDataSource()
            customers = New BindingList(Of Customer)()
            ' Even indexes are John and odd ones Mike. i = 0 gives Age 70, Weight 50, Height 150;
            ' i = 49 gives 21, 99, 199.
            For i As Integer = 0 To 49
                Dim customer As New Customer()
                customer.Name = "Mike"
                If i Mod 2 = 0 Then
                    customer.Name = "John"
                End If
                customer.Age = 70 - i
                customer.Weight = 50 + i
                customer.Height = 150 + i
                customers.Add(customer)
            Next i
        End Sub
    End Class
End Namespace
