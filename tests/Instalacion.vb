''' <summary>
''' Copies of the stand-in installation folder in a temporary folder, and a Nomina whose licence
''' check the test passes itself.
''' </summary>
Module Instalacion

    Function Copiar() As String
        Dim origen As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "instalacion"))
        Dim destino As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        For Each fichero As String In Directory.GetFiles(origen, "*", SearchOption.AllDirectories)
            Dim copia As String = destino & fichero.Substring(origen.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(copia))
            File.Copy(fichero, copia)
        Next
        Return destino & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Conectar is refused by the licence check; the test then sets _validarMochila itself.
    ''' </summary>
    Function Conectada(ByVal camino As String) As Nomina
        Dim nomina As New Nomina()
        Assert.Throws(Of Exception)(Function() nomina.Conectar(camino))
        GetType(Nomina).GetField("_validarMochila", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(nomina, True)
        Return nomina
    End Function

End Module
