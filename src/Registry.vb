' Wraps the native registry functions imported from coredll.dll in shared helpers that read and
' write named values as strings, multi-strings, 32-bit integers and raw bytes, and that list the
' subkeys and values of a key. Each typed setter encodes its input to bytes and passes them to
' SetValue, and each typed getter reads bytes through GetValue and decodes them. SetValue only
' opens an existing key, so CreateKey must run before values are written under a new key.
' ListValues returns valor_registro items sorted by name, and the ValorRegistroACadena methods and
' CadenaGuardarAValorRegistro turn those items into text and back. Most typed helpers catch and
' discard any exception, and the getters then return an empty string, an empty array, 0 or
' Nothing.
Imports System.Runtime.InteropServices
<Module: DefaultCharSet(CharSet.Unicode)>

Public Class Registry

    ''' <summary>
    ''' One named value as listed by ListValues: its name, its type code (one of the REG_ constants
    ''' or any other number) and its raw bytes. CompareTo orders items by name alone, which is what
    ''' lets lista.Sort in ListValues sort them.
    ''' </summary>
    Public Structure valor_registro
        Implements IComparable
        Dim nombre As String
        Dim tipo As Integer
        Dim data() As Byte

        ''' <summary>
        ''' obj must be a valor_registro, since CType throws InvalidCastException for any other
        ''' type.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim temp As Registry.valor_registro
            temp = CType(obj, Registry.valor_registro)
            Return nombre.CompareTo(temp.nombre)
        End Function
    End Structure

    ''' <summary>
    ''' Native registry calls with key handles carried as Integer; the module-level DefaultCharSet
    ''' attribute makes their string arguments marshal as UTF-16, which is why the helpers encode
    ''' value data with Text.Encoding.Unicode.
    ''' </summary>
    Public Class WinApi
        <DllImport("coredll.dll", EntryPoint:="RegOpenKeyEx")> _
        Public Shared Function RegOpenKeyEx(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
        End Function
        <DllImport("coredll.dll", EntryPoint:="RegCloseKey")> _
        Public Shared Function RegCloseKey(ByVal hKey As Integer) As Integer
        End Function
        <DllImport("coredll.dll", EntryPoint:="RegCreateKeyEx")> _
        Public Shared Function RegCreateKeyEx(ByVal hKey As Integer, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByRef lpSecurityAttributes As Integer, ByRef phkResult As Integer, ByRef lpdwDisposition As Integer) As Integer
        End Function
        <DllImport("coredll.dll", EntryPoint:="RegDeleteKey")> _
        Public Shared Function RegDeleteKey(ByVal hKey As Integer, ByVal subkeyName As String) As Integer
        End Function
        <DllImport("coredll.dll", EntryPoint:="RegQueryValueEx")> _
        Public Shared Function RegQueryValueEx(ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData() As Byte, ByRef lpcbData As Integer) As Integer
        End Function
        <DllImport("coredll.dll", EntryPoint:="RegSetValueEx")> _
        Public Shared Function RegSetValueEx(ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByVal lpType As Integer, ByVal lpData() As Byte, ByVal lpcbData As Integer) As Integer
        End Function
        <DllImport("coredll.dll", EntryPoint:="RegDeleteValue")> _
        Public Shared Function RegDeleteValue(ByVal hKey As Integer, ByVal valueName As String) As Integer
        End Function
        <DllImport("coredll.dll", EntryPoint:="RegEnumKeyEx")> _
        Public Shared Function RegEnumKeyEx(ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpKeyName As String, ByRef lpcbName As Integer, ByVal lpReserved As Integer, ByVal lpClass As String, ByRef lpcbClass As Integer, ByRef lpftLastWriteTime As Long) As Integer
        End Function
        ''' <summary>
        ''' The data buffer is declared as a String, so ListValues gets value data inside a
        ''' character buffer and turns it back into bytes itself.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="RegEnumValue")> _
        Public Shared Function RegEnumValue(ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByRef lpcbValueName As Integer, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
        End Function
    End Class

    ''' <summary>
    ''' Predefined root handles; each member is passed directly as the hKey argument of the native
    ''' calls.
    ''' </summary>
    Enum RootKey
        ClassesRoot = &H80000000
        CurrentUser = &H80000001
        LocalMachine = &H80000002
        Users = &H80000003
    End Enum

    ''' <summary>
    ''' Type codes stored in valor_registro.tipo and passed to RegSetValueEx; the text conversion
    ''' methods below choose their case from them.
    ''' </summary>
    Public Const REG_SZ = 1
    Public Const REG_EXPAND_SZ = 2
    Public Const REG_BINARY = 3
    Public Const REG_DWORD = 4
    Public Const REG_MULTI_SZ = 7

    ''' <summary>
    ''' Access mask used by every open except the one in GetValue, which passes 0;
    ''' ERROR_NO_MORE_ITEMS is the status that ends both enumeration loops.
    ''' </summary>
    Public Const KEY_ALL_ACCESS = &H3F
    Public Const ERROR_SUCCESS = 0
    Public Const ERROR_NO_MORE_ITEMS = 259

    ''' <summary>
    ''' All members are shared, and the private constructor stops the class from being created
    ''' outside itself.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates the key, or opens it if it already exists, and closes the handle at once. The result
    ''' is the native status, with ERROR_SUCCESS (0) meaning success.
    ''' </summary>
    Public Shared Function CreateKey(ByVal rootKey As Registry.RootKey, _
        ByVal keyName As String) As Integer

        Dim disp As Integer
        Dim r As Integer = 0
        Dim key As Integer


        r = Registry.WinApi.RegCreateKeyEx(rootKey, keyName, 0, Nothing, 0, _
            KEY_ALL_ACCESS, 0, key, disp)

        Registry.WinApi.RegCloseKey(key)

        Return r
    End Function


    ''' <summary>
    ''' Returns the native status of RegDeleteKey; nothing is caught here.
    ''' </summary>
    Public Shared Function DeleteKey(ByVal rootKey As Registry.RootKey, _
        ByVal keyName As String) As Integer
        Dim r As Integer = 0

        r = Registry.WinApi.RegDeleteKey(rootKey, keyName)

        Return r
    End Function


    ''' <summary>
    ''' Encodes the text as UTF-16 with no terminating null, so "ab" is stored as 4 bytes. An empty
    ''' string gives no bytes, and SetValue then writes nothing.
    ''' </summary>
    Public Shared Function SetString(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String, _
       ByVal valor As String) _
       As Integer
        Dim datos() As Byte
        Try
            datos = Text.Encoding.Unicode.GetBytes(valor.ToCharArray())
            SetValue(rootKey, keyName, valueName, datos, Registry.REG_SZ)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string when the key or value is missing, since GetValue then gives Nothing.
    ''' </summary>
    Public Shared Function GetString(ByVal rootKey As Registry.RootKey, _
          ByVal keyName As String, _
          ByVal valueName As String) As String

        Dim data As String = ""

        Try
            Dim datos() As Byte
            datos = GetValue(rootKey, keyName, valueName)
            If Not (datos Is Nothing) Then
                ' Any terminating null stored with the text is trimmed from the returned string.
                data = Text.Encoding.Unicode.GetString(datos, 0, datos.Length).TrimEnd(ControlChars.NullChar)
            End If
        Catch
        End Try
        Return data
    End Function

    ''' <summary>
    ''' Same encoding as SetString, but stored with the REG_EXPAND_SZ type code; no expansion is
    ''' done here.
    ''' </summary>
    Public Shared Function SetStringExpand(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String, _
       ByVal valor As String) _
       As Integer
        Dim datos() As Byte
        Try
            datos = Text.Encoding.Unicode.GetBytes(valor.ToCharArray())
            SetValue(rootKey, keyName, valueName, datos, Registry.REG_EXPAND_SZ)
        Catch
        End Try
    End Function


    ''' <summary>
    ''' Builds the multi-string layout: each item followed by a null, then one more null at the end.
    ''' </summary>
    Public Shared Function SetStringMulti(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String, _
       ByVal valor As String()) _
       As Integer
        Dim cad As String
        Dim datos() As Byte
        Try
            ' For {"a","b"} cad becomes "a\0b\0\0", 5 characters and 10 bytes, and an empty array
            ' gives "\0\0". A Nothing array throws on Length, the Catch discards it and nothing is
            ' written.
            If (valor.Length > 0) Then
                cad = Join(valor, ControlChars.NullChar) & ControlChars.NullChar
            Else
                cad = ControlChars.NullChar
            End If
            cad = cad & ControlChars.NullChar
            datos = Text.Encoding.Unicode.GetBytes(cad)
            SetValue(rootKey, keyName, valueName, datos, Registry.REG_MULTI_SZ)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Reads the value as UTF-16 text and splits it back into items; a failed read leaves cad
    ''' unset, which the split below turns into an empty result.
    ''' </summary>
    Public Shared Function GetStringMulti(ByVal rootKey As Registry.RootKey, _
          ByVal keyName As String, _
          ByVal valueName As String) As String()

        Dim cad As String
        Dim a() As String = Nothing

        Try
            Dim datos() As Byte
            datos = GetValue(rootKey, keyName, valueName)
            If Not (datos Is Nothing) Then
                cad = Text.Encoding.Unicode.GetString(datos, 0, datos.Length)
            End If
        Catch
        End Try

        Dim i As Integer
        Dim T() As String
        ' Stored data ends with two nulls, so the split yields two trailing empty items, which the
        ' ReDim drops. For "a\0b\0\0" the split gives {"a","b","",""} and the result is {"a","b"}.
        ' A missing value or key gives one empty item, and so an empty result.
        T = Split(cad, ControlChars.NullChar)
        ReDim a(Math.Max(T.Length - 3, -1))
        For i = 0 To a.Length - 1
            a(i) = T(i)
        Next i

        GetStringMulti = a

    End Function


    ''' <summary>
    ''' Stores the integer as its 4 BitConverter bytes in machine byte order, the same order GetInt
    ''' reads with ToInt32.
    ''' </summary>
    Public Shared Function SetInt(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String, _
       ByVal valor As Integer) _
       As Integer
        Dim datos() As Byte
        Try
            datos = BitConverter.GetBytes(valor)
            SetValue(rootKey, keyName, valueName, datos, Registry.REG_DWORD)
        Catch
        End Try
    End Function


    ''' <summary>
    ''' Returns 0 when the value is missing. Data shorter than 4 bytes makes ToInt32 throw, which is
    ''' caught, so 0 comes back then too; with more than 4 bytes only the first 4 are read.
    ''' </summary>
    Public Shared Function GetInt(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String) _
       As Integer


        Dim v As Integer = 0
        Try
            Dim datos() As Byte
            datos = GetValue(rootKey, keyName, valueName)
            If Not (datos Is Nothing) Then
                v = BitConverter.ToInt32(datos, 0)
            End If
        Catch
        End Try
        Return v
    End Function


    ''' <summary>
    ''' Writes the bytes unchanged; an empty array writes nothing, and a Nothing array throws inside
    ''' SetValue and is caught here.
    ''' </summary>
    Public Shared Function SetBinary(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String, _
       ByVal valor() As Byte) _
       As Integer
        Try
            SetValue(rootKey, keyName, valueName, valor, Registry.REG_BINARY)
        Catch
        End Try
    End Function


    ''' <summary>
    ''' Returns Nothing, not an empty array, when the key or value is missing.
    ''' </summary>
    Public Shared Function GetBinary(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String) _
       As Byte()
        Dim v() As Byte = Nothing
        Try
            v = GetValue(rootKey, keyName, valueName)
        Catch
        End Try
        Return v
    End Function

    ''' <summary>
    ''' Returns the subkey names sorted with the default string comparer, or Nothing when the key
    ''' cannot be opened; an open key with no subkeys gives an empty array.
    ''' </summary>
    Public Shared Function ListKeys(ByVal rootkey As Registry.RootKey, ByVal subkey As String) As Array
        'Enumera las subclaves de la clave en subkey'

        Dim key As Integer
        Dim cont As Integer
        Dim tam As Integer
        Dim clave As String
        Dim reservado As Integer
        Dim lista As New Collections.ArrayList
        Dim v() As String


        reservado = 0
        If Registry.WinApi.RegOpenKeyEx(rootkey, subkey, 0, KEY_ALL_ACCESS, key) = Registry.ERROR_SUCCESS Then
            cont = 0
            ' The name buffer holds 255 characters, and tam gives that capacity on entry and
            ' receives the name length on return, so both are reset before every call.
            clave = Space(255)
            tam = 255
            While (Registry.WinApi.RegEnumKeyEx(key, cont, clave, tam, 0, "", reservado, reservado) <> Registry.ERROR_NO_MORE_ITEMS)
                ' Cuts the name to the reported length, dropping the unused padding spaces.
                clave = Left(clave, tam)
                lista.Add(clave)
                cont = cont + 1
                clave = Space(255)
                tam = 255
            End While
            lista.Sort()
            ReDim v(lista.Count - 1)
            For cont = 0 To lista.Count - 1
                v(cont) = CType(lista(cont), String)
            Next cont
            ListKeys = v
            Registry.WinApi.RegCloseKey(key)
        End If
    End Function

    ''' <summary>
    ''' Returns each value of the key as a valor_registro, sorted by name through CompareTo, or
    ''' Nothing when the key cannot be opened.
    ''' </summary>
    Public Shared Function ListValues(ByVal rootkey As Registry.RootKey, ByVal subkey As String) As Array
        'Enumera los valores de la clave en subkey'

        Dim key As Integer
        Dim cont As Integer
        Dim i As Integer
        Dim nom As String
        Dim valor As String
        Dim valor_byte() As Byte
        Dim tipo As Int32
        Dim lista As New Collections.ArrayList
        Dim v As valor_registro


        i = 0
        If Registry.WinApi.RegOpenKeyEx(rootkey, subkey, 0, KEY_ALL_ACCESS, key) = Registry.ERROR_SUCCESS Then
            Dim TamBuffNom As Integer
            Dim TamBuffVal As Integer
            cont = 0
            ' Name and data share 255-character buffers; TamBuffNom receives the name length in
            ' characters and TamBuffVal the data length in bytes, so all four are reset after each
            ' item.
            nom = Space(255)
            valor = Space(255)
            TamBuffNom = 255
            TamBuffVal = 255
            While (Registry.WinApi.RegEnumValue(key, cont, nom, TamBuffNom, 0, tipo, valor, TamBuffVal) <> Registry.ERROR_NO_MORE_ITEMS)
                nom = Left(nom, TamBuffNom)
                ' The data is read back from the character buffer as UTF-16 bytes. For a DWORD,
                ' TamBuffVal is 4, Left keeps 4 characters, GetBytes gives 8 bytes, and the copy
                ' below keeps the first 4.
                valor = Left(valor, TamBuffVal)
                valor_byte = Text.Encoding.Unicode.GetBytes(valor)
                ' Data longer than the 255-byte buffer was not copied, so it is read whole by name.
                If TamBuffVal > 255 Then valor_byte = GetValue(rootkey, subkey, nom)
                ' v.data gets exactly TamBuffVal bytes. v is reused, but ReDim gives it a new
                ' array each time, so the items already added to lista keep their own data.
                ReDim v.data(TamBuffVal - 1)
                For i = 0 To TamBuffVal - 1
                    v.data(i) = valor_byte(i)
                Next i
                v.tipo = tipo
                v.nombre = nom

                lista.Add(v)
                cont = cont + 1
                nom = Space(255)
                valor = Space(255)
                TamBuffNom = 255
                TamBuffVal = 255
            End While
            lista.Sort()
            Dim valores() As valor_registro
            ' With no values ReDim valores(-1) makes an empty array.
            ReDim valores(lista.Count - 1)
            For cont = 0 To lista.Count - 1
                valores(cont) = CType(lista(cont), Registry.valor_registro)
            Next cont
            ListValues = valores
            Registry.WinApi.RegCloseKey(key)
        End If
    End Function

    ''' <summary>
    ''' Opens an existing key and writes data with the given type code. A key that does not exist is
    ''' not created, so nothing is written; an empty array also writes nothing.
    ''' </summary>
    Public Shared Function SetValue(ByVal rootKey As Registry.RootKey, _
         ByVal keyName As String, _
         ByVal valueName As String, _
         ByVal data() As Byte, _
         ByVal dataType As Integer) As Long
        Dim r As Long
        Dim key As Integer = 0

        Try
            If (WinApi.RegOpenKeyEx(rootKey, keyName, 0, KEY_ALL_ACCESS, key) = ERROR_SUCCESS) Then
                Dim n As Integer = data.GetLength(0)
                If (n <> 0) Then
                    WinApi.RegSetValueEx(key, valueName, 0, dataType, data, n)
                End If
            End If
        Finally
            ' The handle is closed even when the write throws.
            WinApi.RegCloseKey(key)
        End Try

        Return r
    End Function


    ''' <summary>
    ''' Reads the raw bytes of a value in two calls: the first passes no buffer to learn the size in
    ''' readBytes, the second fills an array of exactly that size. Returns Nothing when the key
    ''' cannot be opened or the size stays 0.
    ''' </summary>
    Public Shared Function GetValue(ByVal rootKey As Registry.RootKey, _
       ByVal keyName As String, _
       ByVal valueName As String) _
       As Byte()


        Dim data() As Byte = Nothing
        Dim key As Integer = 0
        Dim readBytes As Integer
        Dim valueType As Integer

        Try
            If (WinApi.RegOpenKeyEx(rootKey, keyName, 0, 0, key) = ERROR_SUCCESS) Then
                readBytes = 0
                WinApi.RegQueryValueEx(key, valueName, 0, valueType, Nothing, readBytes)

                If (readBytes <> 0) Then
                    ReDim data(readBytes - 1)

                    WinApi.RegQueryValueEx(key, valueName, 0, _
                         valueType, data, readBytes)

                End If

            End If
        Finally
            ' Only a handle that the open filled in is closed.
            If (key <> 0) Then
                WinApi.RegCloseKey(key)
            End If
        End Try

        Return data
    End Function

    ''' <summary>
    ''' Tests for a key by opening it with full access, so any failure to open, whatever the reason,
    ''' gives False.
    ''' </summary>
    Public Shared Function ExisteClave(ByVal root As Registry.RootKey, ByVal clave As String) As Boolean
        Dim key As Integer
        If Registry.WinApi.RegOpenKeyEx(root, clave, 0, KEY_ALL_ACCESS, key) = Registry.ERROR_SUCCESS Then
            ExisteClave = True
        Else
            ExisteClave = False
        End If
        If (key <> 0) Then
            WinApi.RegCloseKey(key)
        End If
    End Function

    ''' <summary>
    ''' A size-only query: success means the value exists, whatever its size or type, and a key that
    ''' cannot be opened gives False.
    ''' </summary>
    Public Shared Function ExisteValor(ByVal root As Registry.RootKey, ByVal clave As String, ByVal valor As String) As Boolean
        Dim key As Integer
        Dim tam As Integer
        Dim tipo As Integer

        If Registry.WinApi.RegOpenKeyEx(root, clave, 0, KEY_ALL_ACCESS, key) = Registry.ERROR_SUCCESS Then
            tam = 0
            If (Registry.WinApi.RegQueryValueEx(key, valor, 0, tipo, Nothing, tam) = ERROR_SUCCESS) Then
                ExisteValor = True
            Else
                ExisteValor = False
            End If
        Else
            ExisteValor = False
        End If
        If (key <> 0) Then
            WinApi.RegCloseKey(key)
        End If

    End Function

    ''' <summary>
    ''' Turns a listed value into display text by its type; the final trimming of nulls and then
    ''' trailing spaces applies to every case.
    ''' </summary>
    Public Shared Function ValorRegistroACadena(ByVal v As valor_registro) As String
        Dim valor_mostrado As String
        Dim cont As Integer
        Select Case v.tipo
            Case Registry.REG_SZ
                'Reg_SZ'
                valor_mostrado = Text.Encoding.Unicode.GetString(v.data, 0, v.data.Length)
            Case Registry.REG_EXPAND_SZ
                valor_mostrado = Text.Encoding.Unicode.GetString(v.data, 0, v.data.Length)
            ' Str puts a leading space before a non-negative number, as in " 5", and the RTrim at
            ' the end leaves it in place.
            Case Registry.REG_DWORD
                'Reg_DWORD'
                valor_mostrado = Str(BitConverter.ToInt32(v.data, 0))
            ' The last 4 bytes, the two closing nulls, are dropped before splitting, so "a\0b\0\0"
            ' (10 bytes) becomes "a\0b" and then "a || b".
            Case Registry.REG_MULTI_SZ
                'Reg_MULTI_SZ'
                valor_mostrado = Text.Encoding.Unicode.GetString(v.data, 0, v.data.Length - 4)
                Dim s() As String
                s = Split(valor_mostrado, ControlChars.NullChar)
                valor_mostrado = Join(s, " || ")
            Case Else
                'Tratamiento hexadecimal (Registry.REG_BINARY y desconocidos)'
                valor_mostrado = ""
                ' Each byte becomes two hex digits and a space, so {&H0A, &HFF} gives "0A FF " and
                ' the final RTrim removes the last space.
                For cont = 0 To v.data.Length - 1
                    valor_mostrado = valor_mostrado & Hex(v.data(cont)).PadLeft(2, "0"c) & " "
                Next cont
        End Select
        ValorRegistroACadena = RTrim(valor_mostrado.TrimEnd(ControlChars.NullChar))
    End Function

    ''' <summary>
    ''' Like ValorRegistroACadena, but REG_MULTI_SZ falls into the hex case, so every type other
    ''' than the two string types and REG_DWORD is saved as hex that CadenaGuardarAValorRegistro
    ''' reads back byte for byte.
    ''' </summary>
    Public Shared Function ValorRegistroACadenaGuardar(ByVal v As valor_registro) As String
        Dim valor_mostrado As String
        Dim cont As Integer
        Select Case v.tipo
            Case Registry.REG_SZ
                'Reg_SZ'
                valor_mostrado = Text.Encoding.Unicode.GetString(v.data, 0, v.data.Length)
            Case Registry.REG_EXPAND_SZ
                valor_mostrado = Text.Encoding.Unicode.GetString(v.data, 0, v.data.Length)
            Case Registry.REG_DWORD
                'Reg_DWORD'
                valor_mostrado = Str(BitConverter.ToInt32(v.data, 0))
            Case Else
                'Tratamiento hexadecimal'
                valor_mostrado = ""
                For cont = 0 To v.data.Length - 1
                    valor_mostrado = valor_mostrado & Hex(v.data(cont)).PadLeft(2, "0"c) & " "
                Next cont
        End Select
        ValorRegistroACadenaGuardar = RTrim(valor_mostrado.TrimEnd(ControlChars.NullChar))
    End Function

    ''' <summary>
    ''' Rebuilds a valor_registro from text written by ValorRegistroACadenaGuardar, with tipo
    ''' choosing how the text becomes bytes.
    ''' </summary>
    Public Shared Function CadenaGuardarAValorRegistro(ByVal nombre As String, ByVal tipo As Integer, ByVal valor As String) As valor_registro
        Dim res As valor_registro
        Dim donde() As Byte
        Select Case tipo
            Case Registry.REG_SZ
                'Reg_SZ'
                ' No terminating null is added, which matches SetString.
                donde = Text.Encoding.Unicode.GetBytes(valor.ToCharArray())
            Case Registry.REG_EXPAND_SZ
                donde = Text.Encoding.Unicode.GetBytes(valor.ToCharArray())
            Case Registry.REG_DWORD
                'Reg_DWORD'
                ' Val reads only the leading number and gives 0 for text that is not numeric. A
                ' value outside the Int32 range makes CInt throw OverflowException.
                donde = BitConverter.GetBytes(CInt(Val(valor)))
            Case Else
                'Tratamiento hexadecimal'
                Dim cont As Integer
                Dim v() As String
                ' Tokens must be separated by single spaces, which matches the output of
                ' ValorRegistroACadenaGuardar. Each token is read as hex, and a token above FF
                ' makes CByte throw OverflowException. Empty text gives no bytes.
                v = Split(Trim(valor), " ")
                If Trim(valor) = "" Then ReDim v(-1)
                ReDim donde(v.Length - 1)
                For cont = 0 To v.Length - 1
                    ' For the token "0A", Val("&h0A") is 10, so the stored byte is &H0A.
                    donde(cont) = CByte(Val("&h" & v(cont)))
                Next cont
        End Select
        With res
            .tipo = tipo
            .nombre = nombre
            .data = donde
        End With
        CadenaGuardarAValorRegistro = res
    End Function

End Class
