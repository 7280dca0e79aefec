' Stand-in for the ADOX COM type library, which `dotnet build` can't reference. Catalog hands
' Create on to the ADOX.Catalog COM class that Windows registers, late bound through its ProgID.
Namespace ADOX

    Public Class Catalog

        ''' <summary>
        ''' Creates the database file that the connection string names. Where the ProgID is not
        ''' registered, GetTypeFromProgID throws a COMException.
        ''' </summary>
        Public Function Create(ByVal ConnectString As String) As Object
            Dim catalog As Object = Activator.CreateInstance(Type.GetTypeFromProgID("ADOX.Catalog", True))
            Return catalog.Create(ConnectString)
        End Function

    End Class

End Namespace
