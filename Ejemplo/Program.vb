''' <summary>
''' What a calling program does: connects to the installation folder given as the argument (ending
''' with a separator), reads company 1 and disconnects.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim nomina As New ServiciosV5.Nomina()
        Try
            Console.WriteLine("Conectar: " & nomina.Conectar(args(0)))
        Catch ex As Exception
            Console.WriteLine("Conectar: " & ex.Message)
        End Try
        Try
            Dim datos As New ServiciosV5.Nomina.DatosEmpresa
            Console.WriteLine("TratarEmpresa: " & nomina.TratarEmpresa(ServiciosV5.Nomina.Operacion.Leer, 1, datos))
            Console.WriteLine("Empresa: " & Trim(New String(datos.Nomemp)))
        Catch ex As Exception
            Console.WriteLine("TratarEmpresa: " & ex.Message)
        End Try
        nomina.Desconectar()
    End Sub
End Module
