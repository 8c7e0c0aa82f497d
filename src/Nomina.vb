Imports System.Runtime.InteropServices

''' <summary>
''' Every public operation except Conectar and Desconectar throws _ProtectionMessage until Conectar
''' has set _validarMochila, and again after Desconectar. Data crosses to the native side as
''' fixed-width ANSI character arrays whose widths come from the constants below.
''' </summary>
Public Class Nomina

#Region "Constantes "
    Private Const _IDMochila As String = "35"
    Private Const _IDValMochila As String = "A2"
    Private Const _ProtectionMessage As String = "El módulo de Enlace no está activado"
    Private Const _ProtectionMessage1 As String = "No hay licencias disponibles"
    Private Const _ProtectionMessage2 As String = "Error inicializando el enlace con a3nom (NINICIALIZAPRELINE)"
#End Region

#Region "Variables Globales"
    Private _caminoNomina As String = String.Empty
    Private _caminoTablas As String = String.Empty
    Private _validarMochila As Boolean = False
#Region "Variable LOG"
    ' --------------- Variable para el Log -------------------
    Private ReadOnly _HayLog As Boolean
    Private ReadOnly _NomLog As String 'fichero de log
    ' --------------------------------------------------------
#End Region
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Logging is enabled only if a file named "HayLog" exists in the current directory when the
    ''' object is built. The log path is fixed at that moment, so later changes of the current
    ''' directory by this class do not move the log.
    ''' </summary>
    Public Sub New()
        If System.IO.File.Exists("HayLog") Then
            _HayLog = True
            _NomLog = System.IO.Directory.GetCurrentDirectory() & "\ServiciosV5.log"
            GrabarLog(" * ------- Inicio Objeto Nómina en Servicios V5 ---------*")
            GrabarLog("Directorio Actual :" & System.IO.Directory.GetCurrentDirectory())
            GrabarLog("Usuario Actual: " & Environment.UserName)
        End If
    End Sub
#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Establece la conexión con el área "Enlace con WTS"
    ''' </summary>
    ''' <param name="caminoNomina">Ruta de la instalación de la aplicación a3Nom</param>
    ''' <returns>ok, bloqueado</returns>
    Public Function Conectar(ByVal caminoNomina As String) As String
        '©·¬¬–-	Conectar 
        'Preparar licencia a3Nom para "Área"
        'Llamada NINICIALIZAPRELINE
        GrabarLog("*-------- > Operación Conectar ... ")
        ' caminoNomina is concatenated without a separator, so it must end with one. "C:\NOM\"
        ' gives "C:\NOM\A3ENVVARS.DLL", while "C:\NOM" would give "C:\NOMA3ENVVARS.DLL". The same
        ' holds for STASTART.INI and the table parameter files.
        Dim rutaA3Envvars As String = caminoNomina & "A3ENVVARS.DLL"
        GrabarLog(String.Format("Cargar path A3ENNVARS :{0}", Trim(rutaA3Envvars)))
        ' Must be stored before the two calls below, which both read _caminoNomina. The tables
        ' path they produce must in turn exist before ValidarMochila, which passes it to the
        ' licence routines.
        _caminoNomina = caminoNomina
        'Modificar el PATH de ejecución
        EstablecerDirectorioEjecucion()
        'Modificar el PATH de tablas
        EstablecerDirectorioTablas()

        Dim retorno As New Retorno50

        ' When the environment entry point cannot be loaded or run, nothing is thrown and the
        ' message text itself is returned, so callers must inspect the string. _validarMochila is
        ' left as it was.
        If EjecutarA3ENVVARSDLL(rutaA3Envvars) Then
            GrabarLog("Llamada para prepara Licencia 'ONLINE'... ")
            ' The presence of STASTART.INI selects the licence-server check; otherwise the dongle
            ' check in ValidarMochila runs. Either result sets the flag that every other public
            ' operation tests.
            If System.IO.File.Exists(_caminoNomina & "STASTART.INI") Then
                GrabarLog("Verifica Servidor de licencias... ")
                GrabarLog(String.Format("Ruta: {0}{1}", Trim(caminoNomina), Trim(_nombreAplicacion)))
                _validarMochila = A3AseAppLicIni(_caminoNomina & vbNullChar, _nombreAplicacion)
            Else
                GrabarLog("Valida mochila... ")
                _validarMochila = ValidarMochila()
            End If

            If _validarMochila Then
                GrabarLog("NINICIALIZAPRELINE ....")
                NINICIALIZAPRELINE("3GT", "02", caminoNomina, retorno)
                GrabarLog(String.Format("Resultado NINICIALIZAPRELINE :{0}", Trim(New String(retorno.A3Retorno))))
                GrabarLog("*-------- > Fin Operación Conectar")
                ' Success is not signalled by an exception. The caller gets the trimmed
                ' 50-character result text and must interpret it. _validarMochila is already True
                ' here whatever the text says, so later operations are allowed.
                Return Trim(New String(retorno.A3Retorno))
            Else
                ' A3AseAppLicFin is called before throwing on both licence paths, including when
                ' the dongle check ran instead of A3AseAppLicIni.
                A3AseAppLicFin()
                GrabarLog("error NINICIALIZAPRELINE")
                Throw New Exception(_ProtectionMessage2)
            End If
        Else
            retorno.A3Retorno = "No se a podido cargar configuración componentes"
            GrabarLog("Resultado NINICIALIZAPRELINE : No se a podido cargar configuración componentes")
            GrabarLog("*-------- > Fin Operación Conectar")
            Return Trim(New String(retorno.A3Retorno))
        End If
    End Function

    ''' <summary>
    ''' Cierra la conexión establecida con el área enlace
    ''' </summary>
    Public Sub Desconectar()
        '©·¬¬–-    Desconectar
        'Anular licencia a3Nom abierta para Área
        'NFINALIZA
        GrabarLog("*-------- > Operación Desconectar ...")
        ' Cleared first, so every later operation throws _ProtectionMessage even if NFINALIZA or
        ' the licence release fails.
        _validarMochila = False
        GrabarLog("NFINALIZA()")
        NFINALIZA()
        GrabarLog("Llamada para Liberar la licencia 'ONLINE'... ")
        A3AseAppLicFin()
        GrabarLog("*-------- > Fin Operación Desconectar")
    End Sub

#Region "Otras tareas comunes"

    ''' <summary>
    ''' Realiza una acción sobre el objeto empresa
    ''' </summary>
    ''' <param name="operacionActual">Acción a realizar. Nomina.Operacion.Leer, Modificar, Nuevo, ...</param>
    ''' <param name="Datos">Estructura que define un Empresa.</param>
    ''' <returns>ok, al final de la lista, por Nif, Nombre</returns>
    Public Function TratarEmpresa(ByVal operacionActual As Operacion,
                                  ByVal Empresa As Integer,
                                  ByRef Datos As DatosEmpresa) As String
        '©·¬¬–- PNTRATAEMPRESA (Accion, Bloquear, Empresa, DatosEmpresa, Retorno)
        'Se introduce la información en campos alfanuméricos mediante un tipo ESTRUCTURA
        GrabarLog("* ------> Operación TratarEmpresa ...")
        If _validarMochila Then
            Dim accion As String = String.Empty
            Dim bloqueo As String = String.Empty
            Dim strEmpresa As String
            Dim retorno As New RetornoProceso

            ' Only reads pass: Nuevo and Modificar throw in ObtenerAccion before any native call.
            accion = ObtenerAccion(operacionActual)
            bloqueo = ObtenerBloqueo(operacionActual)
            ' Company numbers become five-digit text, 7 → "00007". Values above 99999 give six or
            ' more digits and no longer fit a five-character code.
            strEmpresa = Format(Empresa, "00000")

            EstablecerDirectorioEjecucion()
            GrabarLog("PNTRATAEMPRESA")
            PNTRATAEMPRESA(accion, bloqueo, strEmpresa, Datos, retorno)
            GrabarLog(String.Format("Resultado PNTRATAEMPRESA: {0}", New String(retorno.A3Retorno2)))
            ' The two-character result is returned untrimmed, unlike the 50-character results
            ' elsewhere.
            Return New String(retorno.A3Retorno2)
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function

    ''' <summary>
    ''' Realiza una acción sobre el objeto centro
    ''' </summary>
    ''' <param name="accionActual">Acción a realizar. Nomina.Operacion.Leer, Modificar, Nuevo, ...</param>
    ''' <returns>ok, al final de la lista, por NIF, CNAE, Nombre</returns>
    Public Function TratarCentro(ByVal accionActual As Operacion,
                                 ByVal Empresa As Integer,
                                 ByRef Centro As Integer,
                                 ByRef Datos As DatosCentro) As String
        '©·¬¬–- PNTRATACENTRO (Accion, Bloquear, Empresa, Centro, DatosCentro, Retorno)
        GrabarLog("* ------> Operación TratarCentro ...")
        If _validarMochila Then
            Dim accion As String = String.Empty
            Dim bloqueo As String = String.Empty
            Dim strEmpresa As String = String.Empty
            Dim strCentro As String = String.Empty
            Dim retorno As New RetornoProceso

            accion = ObtenerAccion(accionActual)
            bloqueo = ObtenerBloqueo(accionActual)
            strEmpresa = Format(Empresa, "00000")
            strCentro = Format(Centro, "00000")

            EstablecerDirectorioEjecucion()
            GrabarLog("PNTRATACENTRO")
            PNTRATACENTRO(accion, bloqueo, strEmpresa, strCentro, Datos, retorno)
            GrabarLog(String.Format("Resultado PNTRATACENTRO: {0}", New String(retorno.A3Retorno2)))
            Centro = strCentro
            Return New String(retorno.A3Retorno2)
        Else
            Throw New Exception(_ProtectionMessage)
        End If

    End Function


    ''' <summary>
    ''' Realiza una acción sobre el objeto trabajador
    ''' </summary>
    ''' <param name="accionActual">Acción a realizar. Nomina.Operaciones.Leer, Modificar, Nuevo, etc...</param>
    ''' <param name="Datos">Estructura por referencia. Donde se recibe, actualiza o establece la información del trabajador.</param>
    ''' <returns>Ok, al final de la lista por Empresa, Código de trabajador, Nombre, NIF, Nómina, Domicilio o CCC.</returns>
    Public Function TratarTrabajador(ByVal accionActual As Operacion,
                                     ByVal Empresa As Integer,
                                     ByVal Centro As Integer,
                                     ByRef Trabajador As String,
                                     ByRef Datos As DatosTrabajador) As String
        'Llamada PNTRATATRABAJADOR (Accion, Bloquear, Empresa, Centro, Trabajador, DatosTrabajador, retorno)
        'Asegurar Código alfanumérico de 6dig
        GrabarLog("* ------> Operación TratarTrabajador ...")
        If _validarMochila Then
            Dim accion As String = String.Empty
            Dim bloqueo As String = String.Empty
            Dim strEmpresa As String = String.Empty
            Dim strCentro As String = String.Empty
            Dim retorno As New RetornoProceso
            Dim strTrabajador As String = String.Empty

            accion = ObtenerAccion(accionActual)
            bloqueo = ObtenerBloqueo(accionActual)
            strEmpresa = Format(Empresa, "00000")
            strCentro = Format(Centro, "00000")

            ' Numeric codes are zero-padded, "42" → "000042"; anything else is upper-cased,
            ' "ab12cd" → "AB12CD". A result that is not exactly six characters, such as "1234567"
            ' or "ABC", is rejected before the native call. A Nothing code fails on ToUpper with a
            ' NullReferenceException.
            If IsNumeric(Trabajador) Then
                strTrabajador = Format(Val(Trabajador), "000000")
            Else
                strTrabajador = Trabajador.ToUpper
            End If
            If strTrabajador.Length <> 6 Then LanzarExcepcion(CodigoDeExcepcion.FormatoCodigoTrabajadorNoEsValido)

            EstablecerDirectorioEjecucion()
            GrabarLog("PNTRATATRABAJADOR")
            PNTRATATRABAJADOR(accion, bloqueo, strEmpresa, strCentro, strTrabajador, Datos, retorno)
            GrabarLog(String.Format("Resultado PNTRATATRABAJADOR {0}: {1}", strTrabajador, New String(retorno.A3Retorno2)))
            ' A "9D" result is reported to callers as "OK"; every other code passes through
            ' unchanged.
            If retorno.A3Retorno2 = "9D" Then retorno.A3Retorno2 = "OK"
            ' The normalised code is written back, so the caller's variable changes, for example
            ' "42" becomes "000042".
            Trabajador = strTrabajador
            Return New String(retorno.A3Retorno2)
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function
    ''' <summary>
    ''' Realiza una acción sobre el objeto trabajador
    ''' </summary>
    ''' <param name="accionActual">Acción a realizar. Nomina.Operaciones.Leer, Modificar, Nuevo, etc...</param>
    ''' <param name="Datos">Estructura por referencia. Donde se recibe, actualiza o establece la información del trabajador.</param>
    ''' <returns>Ok, al final de la lista por Empresa, Código de trabajador, Nombre, NIF, Nómina, Domicilio o CCC.</returns>
    Public Function TratarTrabajadorX(ByVal accionActual As Operacion,
                                     ByVal Empresa As Integer,
                                     ByVal Centro As Integer,
                                     ByRef Trabajador As String,
                                     ByRef Datos As DatosTrabajadorX) As String
        'Llamada PNTRATATRABAJADOR (Accion, Bloquear, Empresa, Centro, Trabajador, DatosTrabajador, retorno)
        'Asegurar Código alfanumérico de 6dig
        GrabarLog("* ------> Operación TratarTrabajadorX ...")
        If _validarMochila Then
            Dim accion As String = String.Empty
            Dim bloqueo As String = String.Empty
            Dim strEmpresa As String = String.Empty
            Dim strCentro As String = String.Empty
            Dim retorno As New RetornoProceso
            Dim strTrabajador As String = String.Empty

            accion = ObtenerAccion(accionActual)
            bloqueo = ObtenerBloqueo(accionActual)
            strEmpresa = Format(Empresa, "00000")
            strCentro = Format(Centro, "00000")

            ' Same six-character normalisation and length check as TratarTrabajador.
            If IsNumeric(Trabajador) Then
                strTrabajador = Format(Val(Trabajador), "000000")
            Else
                strTrabajador = Trabajador.ToUpper
            End If
            If strTrabajador.Length <> 6 Then LanzarExcepcion(CodigoDeExcepcion.FormatoCodigoTrabajadorNoEsValido)

            EstablecerDirectorioEjecucion()
            GrabarLog("PNTRATATRABAJADORX")
            ' PNTRATATRABAJADOX takes DatosTrabajadorX, which is DatosTrabajador plus one trailing
            ' character.
            PNTRATATRABAJADOX(accion, bloqueo, strEmpresa, strCentro, strTrabajador, Datos, retorno)
            GrabarLog(String.Format("Resultado PNTRATATRABAJADORX {0}: {1}", strTrabajador, New String(retorno.A3Retorno2)))
            ' As in TratarTrabajador, "9D" is reported as "OK".
            If retorno.A3Retorno2 = "9D" Then retorno.A3Retorno2 = "OK"

            Trabajador = strTrabajador
            Return New String(retorno.A3Retorno2)
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function
    ''' <summary>
    ''' Operaciones de alta sobre Vida Laboral de un trabajador
    ''' </summary>
    ''' <param name="Trabajador">Código de trabajador</param>
    ''' <param name="FechaInicio">Fecha de Inicio Vida Laboral</param>
    ''' <param name="FechaFin">Fecha Fin Vida Laboral</param>
    ''' <param name="Datos">Estructura que define los datos de Vida Laboral</param>
    ''' <returns>ok </returns>
    Public Function TratarVidaLaboral(ByVal Empresa As Integer,
                                      ByRef Trabajador As String,
                                      ByRef FechaInicio As Date,
                                      ByRef FechaFin As Date,
                                      ByRef Datos As TVidaLaboral) As String

        GrabarLog("* ------> Operación TratarVidaLaboral ...")
        If _validarMochila Then
            Dim strEmpresa As String = String.Empty
            Dim retorno As New RetornoProceso
            Dim strTrabajador As String = String.Empty

            strEmpresa = Format(Empresa, "00000")

            ' Same six-character normalisation and length check as TratarTrabajador. This call
            ' takes no action or lock letter.
            If IsNumeric(Trabajador) Then
                strTrabajador = Format(Val(Trabajador), "000000")
            Else
                strTrabajador = Trabajador.ToUpper
            End If
            If strTrabajador.Length <> 6 Then LanzarExcepcion(CodigoDeExcepcion.FormatoCodigoTrabajadorNoEsValido)

            EstablecerDirectorioEjecucion()
            GrabarLog("PNVIDALABORAL")
            ' Both dates go out as eight-digit yyyyMMdd text, with any time part dropped.
            Dim strFechaInicio As String = String.Format("{0:yyyyMMdd}", FechaInicio)
            Dim strFechaFin As String = String.Format("{0:yyyyMMdd}", FechaFin)
            PNVIDALABORAL(strEmpresa, strTrabajador, strFechaInicio, strFechaFin, Datos, retorno)
            GrabarLog(String.Format("Resultado PNVIDALABORAL {0}: {1}", strTrabajador, New String(retorno.A3Retorno2)))
            If retorno.A3Retorno2 = "9D" Then retorno.A3Retorno2 = "OK"

            Trabajador = strTrabajador
            Return New String(retorno.A3Retorno2)
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function
    ''' <summary>
    ''' Obtiene 'Puesto de Trabajo'
    ''' </summary>
    ''' <returns>ok, al final de la lista por código de puesto, descripción</returns>
    Public Function ObtenerPuestoTrabajo(ByVal accionActual As Operacion, ByVal Empresa As Integer, ByRef Datos As DatosPuestoTrabajo) As String
        '©·¬¬–- Obtener Puesto de Trabajo()
        GrabarLog("* ------> Operación ObtenerPuestoTrabajo ...")
        If _validarMochila Then
            Dim accion As String = String.Empty
            Dim bloqueo As String = String.Empty
            Dim strEmpresa As String
            Dim retorno As New RetornoProceso

            accion = ObtenerAccion(accionActual)
            bloqueo = ObtenerBloqueo(accionActual)
            strEmpresa = Format(Empresa, "00000")

            EstablecerDirectorioEjecucion()
            GrabarLog("NOBTENERPUESTOTRABAJO")
            NOBTENERPUESTOTRABAJO(strEmpresa, accion, Datos, retorno)
            GrabarLog(String.Format("Resultado NOBTENERPUESTOTRABAJO :{0}", New String(retorno.A3Retorno2)))
            Return New String(retorno.A3Retorno2)
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function
    ''' <summary>
    ''' Devuelve todas las categorias profesionales
    ''' </summary>
    ''' <param name="accionActual">Acción Lectura</param>
    ''' <returns>retorno y la estructura DatosCategoriaProfesional rellena</returns>
    Public Function ObtenerCategoriaProfesional(ByVal accionActual As Operacion, ByRef Datos As DatosCategoriaProfesional) As String
        '©·¬¬–- Obtener Categoria Profesional()
        GrabarLog("* ------> Operación ObtenerCategoriaProfesional ...")
        If _validarMochila Then
            Dim accion As String = String.Empty
            Dim retorno As New RetornoProceso
            accion = ObtenerAccion(accionActual)
            EstablecerDirectorioEjecucion()
            GrabarLog("NOBTENERCATEGORIAPROFESIONAL")
            NOBTENERCATEGORIAPROFESIONAL(accion, Datos, retorno)
            GrabarLog(String.Format("Resultado NOBTENERCATEGORIAPROFESIONAL :{0}", New String(retorno.A3Retorno2)))
            Return New String(retorno.A3Retorno2)
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function

    ''' <summary>
    ''' Tratamiento de incidencias
    ''' </summary>
    ''' <returns>ok</returns>
    Public Function TratarIncidencias(ByVal Empresa As Integer, ByVal Datos As DatosIncidencia) As String
        GrabarLog("* ------> Operación TratarIncidencias ...")
        If _validarMochila Then
            Dim strEmpresa As String = String.Empty
            Dim retorno As New Retorno50
            Dim accion As String

            ' The action sent is eight spaces, whatever the caller wants; Operacion plays no part
            ' here.
            accion = Space(8)
            strEmpresa = Format(Empresa, "00000")

            EstablecerDirectorioEjecucion()
            GrabarLog("NTRATAINCIDENCIA")
            NTRATAINCIDENCIA(strEmpresa, accion, Datos, retorno)
            GrabarLog(String.Format("Resultado NTRATAINCIDENCIA :{0}", Trim(New String(retorno.A3Retorno))))
            Return Trim(New String(retorno.A3Retorno))
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function

    ''' <summary>
    ''' Permite definir un índice para encontrar codificaciones en la tabla de imputación
    ''' </summary>
    Public Function ObtenerDatosArbolImputacion(ByVal TablaImputacion As Integer, ByRef DatosImputacion As DatosImputacionArbol) As String
        '©·¬¬–- Obtener datos del arbol de imputación()
        GrabarLog("* ------> Operación ObtenerDatosArbolImputacion ...")
        If _validarMochila Then
            Dim tablaImputa As String = String.Empty
            Dim retorno As New Retorno50

            ' Table numbers become two-digit text, 3 → "03"; 100 or more no longer fits two
            ' characters.
            tablaImputa = Format(TablaImputacion, "00")
            ' This method and ObtenerDatosNodosImputacion do not set the current directory, so
            ' whatever directory the previous call left is in effect.
            GrabarLog("NOBTENERREG2TABLAIMPUTACION")
            NOBTENERREG2TABLAIMPUTACION(tablaImputa, DatosImputacion, retorno)
            GrabarLog(String.Format("Resultado NOBTENERREG2TABLAIMPUTACION :{0}", Trim(New String(retorno.A3Retorno))))
            Return Trim(New String(retorno.A3Retorno))
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function

    ''' <summary>
    ''' Permite acceder a los datos de Imputación de Costes
    ''' </summary>
    Public Function ObtenerDatosNodosImputacion(ByVal TablaImputacion As Integer, ByRef DatosImputacion As DatosImputacionNodo) As String
        '©·¬¬–- Obtener datos de imputación()
        GrabarLog("* ------> Operación ObtenerDatosNodosImputacion ...")
        If _validarMochila Then
            Dim tablaImputa As String = String.Empty
            Dim retorno As New Retorno50
            retorno.A3Retorno = "OK".PadRight(cA3NOMEReturn)
            tablaImputa = Format(TablaImputacion, "00")
            GrabarLog("NOBTENERREG1TABLAIMPUTACION")
            NOBTENERREG1TABLAIMPUTACION(tablaImputa, DatosImputacion, retorno)
            GrabarLog(String.Format("Resultado NOBTENERREG1TABLAIMPUTACION :{0}", Trim(New String(retorno.A3Retorno))))
            Return Trim(New String(retorno.A3Retorno))
        Else
            Throw New Exception(_ProtectionMessage)
        End If
    End Function
#End Region
#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Convierte una acción en su correspondiente letra a3Nom
    ''' </summary>
    ''' <param name="accionActual">Acción de Nomina.Operacion</param>
    ''' <returns>letra utilizada ONLINE</returns>
    Private Function ObtenerAccion(ByVal accionActual As Operacion) As String
        GrabarLog("ObtenerAccion ...")
        Dim valor As String = String.Empty
        ' Leer sends "L" and Siguiente sends "S". Bloquear, Desbloquear and any other value read
        ' with "L". Nuevo and Modificar throw, so no operation that goes through this mapping can
        ' write.
        Select Case accionActual
            Case Operacion.Leer
                valor = "L"
            Case Operacion.Siguiente
                valor = "S"
            Case Operacion.Nuevo
                Throw New Exception("Acción no permitida")
            Case Operacion.Modificar
                Throw New Exception("Acción no permitida")
            Case Else
                valor = "L"
        End Select
        GrabarLog("Accion = " + valor)
        Return valor
    End Function

    ''' <summary>
    ''' Si la operación actual está bloqueada o no
    ''' </summary>
    Private Function ObtenerBloqueo(ByVal accionActual As Operacion) As String
        GrabarLog("ObtenerBloqueo ...")
        Dim valor As String = String.Empty

        ' Only Bloquear sends "S". Desbloquear sends "N", the same as a plain read.
        If accionActual = Operacion.Bloquear Then
            valor = "S"
        Else
            valor = "N"
        End If
        GrabarLog("Bloqueo = " + valor)
        Return valor
    End Function

    ''' <summary>
    ''' Define el Current Directory con el camino del ejecutable de a3Nom
    ''' </summary>
    Private Sub EstablecerDirectorioEjecucion()
        GrabarLog("Establecer path ejecución")
        If _caminoNomina = String.Empty Then
            LanzarExcepcion(CodigoDeExcepcion.A3NomSinDefinir)
        End If
        If Not System.IO.Directory.Exists(_caminoNomina) Then
            LanzarExcepcion(CodigoDeExcepcion.A3NomNoExiste)
        End If
        GrabarLog("Establece Current DIrectory a: " & _caminoNomina)
        ' The current directory is process-wide, so it is set again before each native call
        ' instead of once in Conectar. Any other code in the process that opens relative paths
        ' sees this change.
        Environment.CurrentDirectory = _caminoNomina
    End Sub
    ''' <summary>
    ''' Proceso de busqueda del camino de tablas
    ''' </summary>
    Private Sub EstablecerDirectorioTablas()
        GrabarLog("EstablecerDirectorioTablas ")
        Dim objTextReader As IO.StreamReader
        ' TPARAGENS.DAT is preferred, and TPARAGEN.DAT is read only when it does not exist. Both
        ' names are built by plain concatenation, so _caminoNomina must already end with a path
        ' separator.
        Dim nomArchivo As String = _caminoNomina & "TPARAGENS.DAT"
        Try
            If Not IO.File.Exists(nomArchivo) Then
                nomArchivo = _caminoNomina & "TPARAGEN.DAT"
            End If
            GrabarLog("Lectura de TPARAGEN.DAT")
            objTextReader = New IO.StreamReader(nomArchivo)
            _caminoTablas = objTextReader.ReadToEnd()
            _caminoTablas = _caminoTablas + Space(45)
            ' The file text is padded with 45 spaces so that Substring(4, 40) cannot run past the
            ' end of a short file. Characters 4 to 43 hold the table path: a 10-character file
            ' gives its last 6 characters followed by 34 spaces.
            _caminoTablas = _caminoTablas.Substring(4, 40)
            ' Strips trailing spaces, nulls and control characters (code 32 or below), so a field
            ' filled only with blanks or NULs ends up empty and takes the branch below.
            While (_caminoTablas.Length > 0 AndAlso Asc(_caminoTablas.Substring(_caminoTablas.Length - 1, 1)) <= 32)
                _caminoTablas = _caminoTablas.Substring(0, _caminoTablas.Length - 1)
            End While
            objTextReader.Close()
            objTextReader.Dispose()
            GrabarLog("Leido y cerrado : " & nomArchivo)
            If _caminoTablas.Length = 0 Then
                GrabarLog("Path de tablas no informado, es igual al path de nómina")
                _caminoTablas = _caminoNomina
            ElseIf _caminoTablas.StartsWith("\") And _caminoNomina.StartsWith("\\") Then
                Dim pos As Integer
                For pos = _caminoNomina.Length - 2 To 0 Step -1
                    Dim borde As String = _caminoNomina.Substring(pos).ToUpper
                    If _caminoTablas.ToUpper.StartsWith(borde) Then
                        _caminoTablas = _caminoNomina.Substring(0, pos) + _caminoTablas
                        Exit For
                    End If
                Next
            ElseIf _caminoTablas.StartsWith("\") And _caminoNomina.Substring(1, 1) = ":" Then
                _caminoTablas = _caminoNomina.Substring(0, 2) + _caminoTablas
            ElseIf _caminoTablas.Substring(1, 1) <> ":" Then
                _caminoTablas = _caminoNomina + _caminoTablas
            End If
            GrabarLog("Path de tablas : " + _caminoTablas)
            ' A missing table folder is only logged. Conectar goes on and ValidarMochila receives
            ' that path anyway.
            If Not System.IO.Directory.Exists(_caminoTablas) Then
                GrabarLog("Alerta Path de tablas : " + _caminoTablas + " No existe")
            End If
        Catch ex As Exception
            ' Every failure in this method, whether a missing file or an out-of-range Substring,
            ' surfaces as the same NoSePuedeLeerTPARAGEN message, and the original exception is
            ' dropped.
            LanzarExcepcion(CodigoDeExcepcion.NoSePuedeLeerTPARAGEN)
        End Try
        GrabarLog("Fin EstablecerDirectorioTablas ")
    End Sub

    ''' <summary>
    ''' Lanza una excepción con el mensaje correspondiente al código indicado
    ''' </summary>
    Private Sub LanzarExcepcion(ByVal codigoExcepcion As Integer)
        Dim mensaje As String = String.Empty
        ' A code not listed leaves mensaje empty, and an Exception with an empty message is
        ' thrown.
        Select Case codigoExcepcion
            Case CodigoDeExcepcion.A3NomSinDefinir
                mensaje = "El camino de la aplicación A3Nom no se ha especificado"
            Case CodigoDeExcepcion.A3NomNoExiste
                mensaje = "El camino de la aplicación A3Nom especificado no existe"
            Case CodigoDeExcepcion.FormatoCodigoTrabajadorNoEsValido
                mensaje = "El formato del código del trabajador no es válido"
            Case CodigoDeExcepcion.NoSePuedeLeerTPARAGEN
                mensaje = "No se ha podido leer el fichero TPARAGEN.DAT"
        End Select
        GrabarLog(String.Format("Lanzamiento de Excepción : {0}", mensaje))
        Throw New Exception(mensaje)
    End Sub

    ''' <summary>
    ''' Validación del número de licencia
    ''' </summary>
    ''' <returns>SI/NO</returns>
    Private Function ValidarMochila() As Boolean
        ' Returns True when the licence reader says no dongle read is needed, or when the dongle
        ' contract matches _IDValMochila. Returns False for any other contract and throws when
        ' there is none.
        GrabarLog("Validación Licencia")
        Dim idMochila As String = _IDMochila 'Identificador Licencia en Mochila
        ' vercontrato, clavecontrato and versionContrato are fixed-width buffers of 3, 15 and 15
        ' characters that the native side works on. Their widths must not change.
        Dim vercontrato As String = Space(3)
        Dim retornoNum As Integer = 0
        Dim clavecontrato As String = Space(15)
        Dim versionContrato As String = Space(15)
        Dim leerMochila As String = "S"
        Dim vector As Integer() = New Integer(14) {}
        Dim numeroPuestos As Integer = 100
        Dim camino As String

        Try
            ' _caminoTablas must already be set by EstablecerDirectorioTablas in Conectar. The
            ' explicit null terminator matches the one at the end of _nombreAplicacion.
            camino = Trim(_caminoTablas) & vbNullChar
            GrabarLog("Llamada a TratarMENUAPL ....")
            TratarMENUAPL("L", _
                           camino, _
                           _nombreAplicacion, _
                           clavecontrato, _
                           versionContrato, _
                           leerMochila, _
                           vector, _
                           numeroPuestos)

            GrabarLog("Retorno de TratarMENUAPL, verificación de leer mochila")
            ' If the first TratarMENUAPL call leaves leerMochila other than "S", the licence is
            ' accepted with no dongle step.
            If leerMochila = "S" Then
                GrabarLog("Se ha de leer mochila, Licenciamiento Mochila, se establece camino para carga de Menuli32")
                ' MenuPathTablas must run before MenuSproLicEx so that the dongle read uses the
                ' table path.
                MenuPathTablas(camino)
                GrabarLog("Se lee mochila- Ex")
                MenuSproLicEx(idMochila, _
                              vercontrato, _
                              retornoNum)

                ' Only a blank contract version together with a zero count counts as "not
                ' contracted". Below, only the first two characters of vercontrato are compared.
                If vercontrato = Space(3) And retornoNum = 0 Then
                    'No se ha obtenido ninguna versión de contrato
                    '-------------------------------------------
                    'No contratado. No hay versión de contrato
                    '-------------------------------------------
                    GrabarLog("Fin Validación Licencia-KO-Exception No producto contratado")
                    Throw New Exception(_ProtectionMessage)
                End If
                'OBTENER LA VERSIÓN DEL CONTRATO
                If String.Compare(vercontrato.Substring(0, 2), _IDValMochila) = 0 Then
                    'Almacén
                    clavecontrato = "P" + Space(14)
                    versionContrato = "R" + Space(14)
                    ' The count from the dongle read goes back in vector(0) on the "G" call, with
                    ' the two key buffers refilled to their full 15-character width.
                    vector(0) = retornoNum
                    TratarMENUAPL("G", _
                                  camino, _
                                  _nombreAplicacion, _
                                  clavecontrato, _
                                  versionContrato, _
                                  leerMochila, _
                                  vector, _
                                  numeroPuestos)
                    GrabarLog("Fin Validación Licencia-OK")
                    Return True
                Else
                    GrabarLog("Fin Validación Licencia-KO")
                    Return False
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            GrabarLog("Fin Validación Licencia-KO-Exception")
            ' Every exception, including the _ProtectionMessage thrown above, is rethrown as a
            ' plain Exception carrying only a message, the inner one's when present. Type and
            ' stack trace are lost.
            If ex.InnerException IsNot Nothing Then
                Throw New Exception(ex.InnerException.Message)
            End If
            Throw New Exception(ex.Message)
        End Try
    End Function

#Region "Nominext + Menuli32"
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Private Delegate Sub A3APPBUSCARINFO(ByVal texto As String, ByVal nSize As Long)
    ''' <summary>
    ''' The calling convention of each delegate must match the export it wraps; on 32-bit a mismatch
    ''' corrupts the stack.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Winapi)>
    Private Delegate Sub A3EstablecerEntorno()

    ''' <summary>
    ''' Realiza el control de licencias para A3Nom 7.00+.
    ''' </summary>
    Private Function EjecutarA3APPINDLL(ByVal NombreDLL As Object) As Boolean

        Try
            Dim MiDllLib As IntPtr
            Dim MiDllPtr As IntPtr = IntPtr.Zero
            Dim MiDelegado As A3APPBUSCARINFO = Nothing

            MiDllLib = LoadLibrary(NombreDLL)
            If MiDllLib <> IntPtr.Zero Then
                MiDllPtr = GetProcAddress(MiDllLib, "A3APPBUSCARINFO")
                If Not MiDllPtr = IntPtr.Zero Then

                    MiDelegado = _
                       CType(Marshal.GetDelegateForFunctionPointer(MiDllPtr, _
                       GetType(A3APPBUSCARINFO)), A3APPBUSCARINFO)

                    If Not MiDelegado Is Nothing Then
                        MiDelegado("", 0)
                        EjecutarA3APPINDLL = True
                    End If
                End If
            End If
            FreeLibrary(MiDllLib)
            MiDelegado = Nothing

        Catch
            EjecutarA3APPINDLL = False
        End Try
    End Function

    'Función que realiza las inicializaciones necesarias en las tablas del isam de los datos de seguimiento. 
Private Function EjecutarA3ENVVARSDLL(ByVal NombreDLL As Object) As Boolean
    ' Returns True only if the library loads, exports A3EstablecerEntorno and the call returns.
    ' Any failure gives False. The library is freed right after the call.
    Try
        Dim libreria As IntPtr
        Dim puntero As IntPtr = IntPtr.Zero
        Dim delegado As A3EstablecerEntorno = Nothing

        libreria = LoadLibrary(NombreDLL)
        If libreria <> IntPtr.Zero Then
            puntero = GetProcAddress(libreria, "A3EstablecerEntorno")
            If Not puntero = IntPtr.Zero Then

                delegado = _
                   CType(Marshal.GetDelegateForFunctionPointer(puntero, _
                   GetType(A3EstablecerEntorno)), A3EstablecerEntorno)

                If Not delegado Is Nothing Then
                    delegado()
                    EjecutarA3ENVVARSDLL = True
                End If
            End If
        End If
        FreeLibrary(libreria)
        delegado = Nothing
    Catch
        EjecutarA3ENVVARSDLL = False
    End Try
End Function

    ''' <summary>
    ''' Graba una línea en el fichero de log si está activado
    ''' </summary>
    Private Sub GrabarLog(ByRef Text As String)
        ' Write errors are swallowed, so a locked or unwritable log never breaks an operation.
        ' With _HayLog False nothing is written.
        If _HayLog Then
            Try
                System.IO.File.AppendAllText(_NomLog, Text & vbCrLf)
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region
#End Region

#Region "Declaraciones NominExt"

    ' Declaraciones menuli32.dll (Aplicación de OnLine)
    Private Declare Ansi Sub MenuSproLic Lib "menuli32.dll" (ByVal AplicacioDll2 As String, _
                                 ByVal VersioDll2 As String, _
                                 ByRef NPuestos As Integer)
    '
    Private Declare Ansi Sub MenuSproLicEx Lib "menuli32.dll" (ByVal AplicacioDll2 As String, _
                                       ByVal VersioDll2 As String, _
                                       ByRef NPuestos As Integer)
    ' Informa del camino donde buscar la mochila
    Private Declare Ansi Sub MenuPathTablas Lib "menuli32.dll" (ByVal caminoTablas As String)

    Private Declare Ansi Sub TratarMENUAPLEx Lib "omenuapl.dll" (ByVal funcion As String, _
                                ByVal caminoTablas As String, _
                                ByVal AplicacioDll2 As String, _
                                ByVal tablaNiveles As String, _
                               ByVal tablaRedMon As String, _
                               ByVal leerMochila As String, _
                               ByVal tablaPuestos() As Integer, _
                               ByRef NPuestos As Integer)

    Private Declare Ansi Sub TratarMENUAPL Lib "omenuapl.dll" (ByVal funcion As String, _
                               ByVal caminoTablas As String, _
                               ByVal AplicacioDll2 As String, _
                               ByVal tablaNiveles As String, _
                              ByVal tablaRedMon As String, _
                              ByVal leerMochila As String, _
                              ByVal tablaPuestos() As Integer, _
                              ByRef NPuestos As Integer)


    ''' <summary>
    ''' Ends in a null character, like the paths passed alongside it.
    ''' </summary>
    Private Const _nombreAplicacion As String = "ESPEC" & vbNullChar
    ''' <summary>
    ''' Each width is the byte count of one ANSI field in the native records; changing one shifts
    ''' every field after it.
    ''' </summary>
    Private Const cA3NOMCompanyNIF As Short = 14
    Private Const cA3NOMCompanyName As Short = 40
    Private Const cA3NOMCompanyAttributionID As Short = 2
    Private Const cA3NOMCompanyLogo As Short = 80

    Private Const cA3NOMCompanyWorkPlaceName As Short = 40
    Private Const cA3NOMCompanyWorkPlaceAddressAcronym As Short = 5
    Private Const cA3NOMCompanyWorkPlaceAddressStreetName As Short = 30
    Private Const cA3NOMCompanyWorkPlaceAddressBuildingNumber As Short = 4
    Private Const cA3NOMCompanyWorkPlaceAddressStairWell As Short = 2
    Private Const cA3NOMCompanyWorkPlaceAddressFloor As Short = 2
    Private Const cA3NOMCompanyWorkPlaceAddressGate As Short = 2
    Private Const cA3NOMCompanyWorkPlaceAddressMunicipality As Short = 20
    Private Const cA3NOMCompanyWorkPlaceAddressRegion As Short = 20
    Private Const cA3NOMCompanyWorkPlaceAddressPostalCode As Short = 5
    Private Const cA3NOMCompanyWorkPlaceLeaveDate As Short = 8
    Private Const cA3NOMCompanyWorkPlaceAgreement As Short = 6
    Private Const cA3NOMCompanyWorkPlaceMail As Short = 255

    Private Const cA3NOMEmployeeName As Short = 40
    Private Const cA3NOMEmployeeIdentiferNumber As Short = 14
    Private Const cA3NOMEmployeeWorkPlaceCode As Short = 5
    Private Const cA3NOMEmployeeSex As Short = 1
    Private Const cA3NOMEmployeeCivilStatus As Short = 1
    Private Const cA3NOMEmployeeAddressAcronym As Short = 5
    Private Const cA3NOMEmployeeAddressStreetName As Short = 30
    Private Const cA3NOMEmployeeAddressBuildingNumber As Short = 5
    Private Const cA3NOMEmployeeAddressStairWell As Short = 2
    Private Const cA3NOMEmployeeAddressFloor As Short = 2
    Private Const cA3NOMEmployeeAddressGate As Short = 2
    Private Const cA3NOMEmployeeAddressMunicipality As Short = 20
    Private Const cA3NOMEmployeeAddressRegion As Short = 20
    Private Const cA3NOMEmployeeAddressPostalCode As Short = 5
    Private Const cA3NOMEmployeeTelephone As Short = 13
    Private Const cA3NOMEmployeeMail As Short = 255
    Private Const cA3NOMEmployeeExtension As Short = 4
    Private Const cA3NOMEmployeeSecurityProfileID As Short = 6
    Private Const cA3NOMEmployeeJobTitle As Short = 8
    Private Const cA3NOMEmployeeBirthDate As Short = 8
    Private Const cA3NOMEmployeeLeaveDate As Short = 8
    Private Const cA3NOMEmployeeInitialDate As Short = 8
    Private Const cA3NOMEmployeeProfessionalCategory As Short = 3
    Private Const cA3NOMEmployeekeyPerception As Short = 1

    Private Const cA3AttributionCostLevel1 As Short = 2
    Private Const cA3AttributionCostLevel2 As Short = 2
    Private Const cA3AttributionCostLevel3 As Short = 2
    Private Const cA3AttributionCostLevel4 As Short = 4
    Private Const cA3AttributionNodeDescription As Short = 30
    Private Const cA3AttributionTreeNameDescription As Short = 30

    Private Const cA3NOMAgreementCode As Short = 6
    Private Const cA3NOMClassificationCode As Short = 3
    Private Const cA3NOMClassificationDescription As Short = 30
    Private Const cA3NOMJobTitleCode As Short = 8
    Private Const cA3NOMJobTitleCodeDescription As Short = 30

    ''' <summary>
    ''' Sizes of the two result buffers, Retorno50 and RetornoProceso.
    ''' </summary>
    Private Const cA3NOMEReturn As Short = 50
    Private Const cA3NOMEReturn2 As Short = 2

    Private Declare Ansi Function A3AseAppLicIni Lib "a3asestart.dll" (ByVal pathAplicacion As String, ByVal codAplicacionLicencia As String) As Boolean

    Private Declare Ansi Sub A3AseAppLicFin Lib "a3asestart.dll" ()

    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr
    Private Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, ByVal lpProcName As String) As IntPtr
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Long

    'Inicialización de la API , la primera entrada "3GT" es fija la segunda variable hay
    'que informarla con "02" ,en la tercera hay que poner el directorio de a3nom donde este instalada.
    Private Declare Ansi Sub NINICIALIZAPRELINE Lib "PreLineN.dll" (ByVal Aplicacion As String, ByVal Version As String, ByVal PathNomdir As String, ByRef Retorno As Retorno50)


    'Funcion de petura PRELINE
    Private Declare Ansi Sub NFINALIZA Lib "PreLineN.dll" ()

    'Funcion de tratamiento de empresas
    '________________________________________________________________________
    Private Declare Ansi Sub PNTRATAEMPRESA Lib "PreLineN.dll" (ByVal Accion As String, ByVal Bloquear As String, ByVal Empresa As String, ByRef Datos As DatosEmpresa, ByRef Retorno As RetornoProceso)

    'Funcion de tratamiento de Centros
    '________________________________________________________________________
    Private Declare Ansi Sub PNTRATACENTRO Lib "PreLineN.dll" (ByVal Accion As String, ByVal Bloquear As String, ByVal Empresa As String, ByVal Centro As String, ByRef Datos As DatosCentro, ByRef Retorno As RetornoProceso)

    'Funcion de tratamiento de Trabajadores
    '_________________________________________________________________________
    Private Declare Ansi Sub PNTRATATRABAJADOR Lib "PreLineN.dll" (ByVal Accion As String, ByVal Bloquear As String, ByVal Empresa As String, ByVal Centro As String, ByVal Trabajador As String, ByRef Datos As DatosTrabajador, ByRef Retorno As RetornoProceso)

    'Funcion de tratamiento de Trabajadores X
    '_________________________________________________________________________
    Private Declare Ansi Sub PNTRATATRABAJADOX Lib "PreLineN.dll" (ByVal Accion As String, ByVal Bloquear As String, ByVal Empresa As String, ByVal Centro As String, ByVal Trabajador As String, ByRef Datos As DatosTrabajadorX, ByRef Retorno As RetornoProceso)

    'Funcion de tratamiento de la vida laboral
    '________________________________________________________________________
    Private Declare Ansi Sub PNVIDALABORAL Lib "PreLineN.dll" (ByVal Empresa As String, ByVal Trabajador As String, ByVal FechaInicio As String, ByVal FechaFin As String, ByRef Datos As TVidaLaboral, ByRef Retorno As RetornoProceso)


    'Tratamampiento de incidencias
    Private Declare Ansi Sub NTRATAINCIDENCIA Lib "PreLineN.dll" (ByVal Empresa As String, ByVal Accion As String, ByRef DatosIncidencia As DatosIncidencia, ByRef Retorno As Retorno50)


    Private Declare Ansi Sub NINSERTREG1TABLAIMPUTACION Lib "PreLineN.dll" (ByVal tablaimputacion As String, ByRef DatosImputReg1 As DatosImputacionNodo, ByRef Retorno As Retorno50)

    Private Declare Ansi Sub NINSERTREG2TABLAIMPUTACION Lib "PreLineN.dll" (ByVal tablaimputacion As String, ByRef DatosImputReg2 As DatosImputacionArbol, ByRef Retorno As Retorno50)

    Private Declare Ansi Sub NOBTENERREG1TABLAIMPUTACION Lib "PreLineN.dll" (ByVal tablaimputacion As String, ByRef DatosImputReg1 As DatosImputacionNodo, ByRef Retorno As Retorno50)

    Private Declare Ansi Sub NOBTENERREG2TABLAIMPUTACION Lib "PreLineN.dll" (ByVal tablaimputacion As String, ByRef DatosImputReg2 As DatosImputacionArbol, ByRef Retorno As Retorno50)

    Private Declare Ansi Sub NBORRARTABLAIMPUTACION Lib "PreLineN.dll" (ByVal tablaimputacion As String, ByRef Retorno As Retorno50)

    'Obtener Puesto de Trabajo
    Private Declare Ansi Sub NOBTENERPUESTOTRABAJO Lib "PreLineN.dll" (ByVal strEmpresa As String, ByVal Accion As String, ByRef DatosPuestoTrabajo As DatosPuestoTrabajo, ByRef Retorno As RetornoProceso)

    'Obtener Categoria Profesional
    Private Declare Ansi Sub NOBTENERCATEGORIAPROFESIONAL Lib "PreLineN.dll" (ByVal Accion As String, ByRef DatosCategoriaProfesional As DatosCategoriaProfesional, ByRef Retorno As RetornoProceso)


#End Region

#Region "Codigos de incidencia"

    ''' <summary>
    ''' The code goes into the three-character CodigoInci field; every value here, including 902 to
    ''' 932, has at most three digits.
    ''' </summary>
    Public Enum CodigosIncidencia As Integer
        CONCEPTOS_VARIABLES = 1
        INICIO_IT_ENFERMEDAD = 2
        INICIO_IT_ACCIDENTE = 3
        INICIO_IT_MATERNIDAD_TOTAL = 4
        RECAIDA_ENFERMEDAD = 5
        RECAIDA_ACCIDENTE = 6
        FIN_IT_EXCEPTO_MATERNIDAD_PARCIAL = 7
        ABSENTISMO_INJUSTIFICADO = 8
        INICIO_VACACIONES = 9
        FIN_VACACIONES = 10
        INICIO_HUELGA = 11
        FIN_HUELGA = 12
        INICIO_IT_ENFERMEDAD_CON_COMPLEMENTO = 902
        INICIO_IT__ACCIDENTE_CON_COMPLEMENTO = 903
        INICIO_IT_MATERNIDAD_TOTAL_CON_COMPLEMENTO = 904
        RECAIDA_ENFERMEDAD_CON_COMPLEMENTO = 905
        RECAIDA_ACCIDENTE_CON_COMPLEMENTO = 906
        INICIO_IT__RIESGO_EMBARAZO_CON_COMPLEMENTO = 932
        HUELGA_INFERIOR_A_UN_DIA = 13
        INICIO_EXPEDIENTE_REGULACIÓN = 14
        FIN_EXPEDIENTE_REGULACIÓN = 15
        DIAS_L_CÍTRICOSAGRARIOS = 16 ' Nuevo CODIGO 16 = Días liquidar Imputables a Expediente de Regulacion de Empleo Cítricos-Agrario
        DIAS_L_HORAS_L_TIEMPO_PARCIAL = 17
        DIAS_N_ACTUACIONES_ARTISTAS = 18
        IMPUTACIÓN_DE_COSTES_IMPORTE = 19
        IMPUTACIÓN_DE_COSTES_TIEMPO = 20
        CONCEPTOS_VARIABLES_PAGAS_EXTRAS = 21
        DATOS_DEVENGO_PAGAS_EXTRAS = 22
        IMPORTE_PAGAS_EXTRAS_A_PRORRATEAR = 23
        DATOS_DEVENGO_NÓMINA_MENSUAL = 24
        CPTOS_VAR_P_ATRASOS_DE_P_MENSUAL = 25
        CPTOS_VAR_P_ATRASOS_DE_P_EXTRA = 26
        CPTOS_VAR_ATRASOS_A_REPARTIR_EN_DEV = 27
        DATOS_PRESTAMO = 30
        INICIO_IT_RIESGO_DURANTE_EMBARAZO = 32
        INICIO_IT_MATERNIDAD_PARCIAL = 33
        FIN_IT_MATERNIDAD_PARCIAL = 34
    End Enum

#End Region

#Region "Enumeraciones"
    ''' <summary>
    ''' Only ObtenerAccion and ObtenerBloqueo read these values, and both do so by name.
    ''' </summary>
    Public Enum Operacion
        Leer
        Siguiente
        Nuevo
        Modificar
        Bloquear
        Desbloquear
    End Enum

    ''' <summary>
    ''' Codes that LanzarExcepcion turns into a message.
    ''' </summary>
    Public Enum CodigoDeExcepcion
        A3NomSinDefinir
        A3NomNoExiste
        NoSePuedeLeerTPARAGEN
        FormatoCodigoTrabajadorNoEsValido
    End Enum

#End Region

#Region "Estructuras"
    ''' <summary>
    ''' 50-character result, trimmed before it is returned.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure Retorno50
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEReturn)>
        Dim A3Retorno() As Char
    End Structure

    ''' <summary>
    ''' Two-character result, the one compared with "9D".
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure RetornoProceso
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEReturn2)>
        Dim A3Retorno2() As Char
    End Structure

    ''' <summary>
    ''' Field order and widths mirror the native record, one byte per ANSI character: 14+40+2+80 =
    ''' 136 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosEmpresa
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyNIF)>
        Dim Nifemp() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyName)>
        Dim Nomemp() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyAttributionID)>
        Dim CodTabImpEmp() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyLogo)>
        Dim Logo() As Char
    End Structure

    ''' <summary>
    ''' 674 bytes in all. CodigoImp, ManoObra and Porcentaje use literal widths (120, 12, 60)
    ''' instead of constants.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosTrabajador
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeName)>
        Dim NombreTrabajador() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeIdentiferNumber)>
        Dim NIFTrabajador() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeWorkPlaceCode)>
        Dim Centro() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeSex)>
        Dim Sexo() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeCivilStatus)>
        Dim EstadoCivil() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressAcronym)>
        Dim SiglaDomicilio() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressStreetName)>
        Dim ViaPublica() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressBuildingNumber)>
        Dim Numero() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressStairWell)>
        Dim Escalera() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressFloor)>
        Dim Piso() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressGate)>
        Dim Puerta() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressMunicipality)>
        Dim Municipio() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressRegion)>
        Dim Provincia() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressPostalCode)>
        Dim CodigoPostal() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeTelephone)>
        Dim Telefono1() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeExtension)>
        Dim ExtensionTelefono1() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeTelephone)>
        Dim Telefono2() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeExtension)>
        Dim ExtensionTelefono2() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeSecurityProfileID)>
        Dim CodigoSerie() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeJobTitle)>
        Dim PuestoTrabajo() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeBirthDate)>
        Dim FechaNacimiento() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeLeaveDate)>
        Dim FechaBaja() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeInitialDate)>
        Dim FechaAlta() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=120)>
        Dim CodigoImp() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)>
        Dim ManoObra() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=60)>
        Dim Porcentaje() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeProfessionalCategory)>
        Dim CategoriaProfesional() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeMail)>
        Dim Mail() As Char
    End Structure
#End Region

    ''' <summary>
    ''' Same layout as DatosTrabajador plus ClavePercepcion, 675 bytes; PNTRATATRABAJADOX takes this
    ''' longer record.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosTrabajadorX
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeName)>
        Dim NombreTrabajador() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeIdentiferNumber)>
        Dim NIFTrabajador() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeWorkPlaceCode)>
        Dim Centro() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeSex)>
        Dim Sexo() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeCivilStatus)>
        Dim EstadoCivil() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressAcronym)>
        Dim SiglaDomicilio() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressStreetName)>
        Dim ViaPublica() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressBuildingNumber)>
        Dim Numero() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressStairWell)>
        Dim Escalera() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressFloor)>
        Dim Piso() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressGate)>
        Dim Puerta() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressMunicipality)>
        Dim Municipio() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressRegion)>
        Dim Provincia() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeAddressPostalCode)>
        Dim CodigoPostal() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeTelephone)>
        Dim Telefono1() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeExtension)>
        Dim ExtensionTelefono1() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeTelephone)>
        Dim Telefono2() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeExtension)>
        Dim ExtensionTelefono2() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeSecurityProfileID)>
        Dim CodigoSerie() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeJobTitle)>
        Dim PuestoTrabajo() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeBirthDate)>
        Dim FechaNacimiento() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeLeaveDate)>
        Dim FechaBaja() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeInitialDate)>
        Dim FechaAlta() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=120)>
        Dim CodigoImp() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)>
        Dim ManoObra() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=60)>
        Dim Porcentaje() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeProfessionalCategory)>
        Dim CategoriaProfesional() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeMail)>
        Dim Mail() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeekeyPerception)>
        Dim ClavePercepcion() As Char
    End Structure





    ''' <summary>
    ''' 40+30+20+20+5+8+6+255 = 384 bytes, in this exact order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosCentro
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceName)>
        Dim NomCt() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceAddressStreetName)>
        Dim ViaPubCt() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceAddressMunicipality)>
        Dim PobCt() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceAddressRegion)>
        Dim ProvCt() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceAddressPostalCode)>
        Dim CPCt() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceLeaveDate)>
        Dim FbajaCt() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceAgreement)>
        Dim Convenio() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMCompanyWorkPlaceMail)>
        Dim Mail() As Char
    End Structure

    ' Estructura de vida laboral
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure TVidaLaboral
        ''' <summary>
        ''' One 630-character block with no inner fields split out.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=630)>
        Dim VidaLaboral() As Char
    End Structure

    ' Para la transferencia de datos de incidencias
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosIncidencia
        ''' <summary>
        ''' 48 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeInitialDate)>
        Dim FechaIncidencia() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)>
        Dim CodigoTrab() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMEmployeeWorkPlaceCode)>
        Dim codigoCentro() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)>
        Dim CodigoInci() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)>
        Dim CodigoCpto() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=10)>
        Dim UniCpto() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
        Dim DiasL() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
        Dim HorasL() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)>
        Dim MinutosL() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1)>
        Dim Hospitalizacion() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=6)>
        Dim Porcentaje() As Char
    End Structure


    ' Para la trasnferencia de datos del arbol de imputación de costes
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosImputacionArbol
        ''' <summary>
        ''' The key width is the sum of the four level widths, 2+2+2+4 = 10. The record is
        ''' 10+4×15+30 = 100 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=(cA3AttributionCostLevel1 + cA3AttributionCostLevel2 + cA3AttributionCostLevel3 + cA3AttributionCostLevel4))>
        Dim Reg2ImputClave() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=15)>
        Dim Reg2ImputNivel1() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=15)>
        Dim Reg2ImputNivel2() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=15)>
        Dim Reg2ImputNivel3() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=15)>
        Dim Reg2ImputNivel4() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3AttributionNodeDescription)>
        Dim Reg2ImputDest() As Char
    End Structure

    ' Para la trasnferencia de datos del arbol de imputación de costes
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosImputacionNodo
        ''' <summary>
        ''' 2+2+2+4+30 = 40 bytes; its levels add up to the same 10 as Reg2ImputClave.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3AttributionCostLevel1)>
        Dim Level1() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3AttributionCostLevel2)>
        Dim Level2() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3AttributionCostLevel3)>
        Dim Level3() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3AttributionCostLevel4)>
        Dim Level4() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3AttributionNodeDescription)>
        Dim Description() As Char
    End Structure

    ' Para la transferencia de datos del Puesto de trabajo
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosPuestoTrabajo
        ''' <summary>
        ''' 8+30 = 38 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMJobTitleCode)>
        Dim Codigo() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMJobTitleCodeDescription)>
        Dim Descripcion() As Char
    End Structure

    ' Para la transferencia de datos de la Categoría profesional
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure DatosCategoriaProfesional
        ''' <summary>
        ''' 6+3+30 = 39 bytes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMAgreementCode)>
        Dim CodConvenio() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMClassificationCode)>
        Dim CodCategoria() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=cA3NOMClassificationDescription)>
        Dim DescCategoria() As Char
    End Structure


End Class
