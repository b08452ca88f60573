''' <summary>Jobs 8-11: the Registry class through the coredll stand-in.</summary>
Public Class RegistryTests
    Inherits DeviceTest

    ''' <summary>
    ''' Both constants are fixed per test class, and the base class gives each test an empty
    ''' registry folder, so the same key path can be reused by every test without leftovers.
    ''' </summary>
    Private Const HKCU As Registry.RootKey = Registry.RootKey.CurrentUser
    Private Const Key As String = "Software\PItoMemTest"

    ''' <summary>
    ''' Builds a value record named "v" with a chosen type code and raw bytes, so the text
    ''' conversions can be tested without writing to the registry.
    ''' </summary>
    Private Shared Function Value(ByVal tipo As Integer, ByVal data() As Byte) As Registry.valor_registro
        Return New Registry.valor_registro With {.nombre = "v", .tipo = tipo, .data = data}
    End Function

    <Fact>
    Public Sub KeysAreCreatedFoundAndDeleted()
        ' Creating a nested path makes its parent too; deleting only the parent afterwards shows
        ' that DeleteKey removes a key together with its subkeys.
        Registry.CreateKey(HKCU, Key & "\Sub")
        Assert.True(Registry.ExisteClave(HKCU, Key & "\Sub"))
        Registry.DeleteKey(HKCU, Key)
        Assert.False(Registry.ExisteClave(HKCU, Key))
    End Sub

    <Fact>
    Public Sub TypedValuesReadBackAsWritten()
        Registry.CreateKey(HKCU, Key)
        Registry.SetString(HKCU, Key, "S", "text")
        Registry.SetStringExpand(HKCU, Key, "E", "%TEMP%")
        Registry.SetStringMulti(HKCU, Key, "M", {"a", "b"})
        Registry.SetInt(HKCU, Key, "I", -7)
        Registry.SetBinary(HKCU, Key, "B", New Byte() {1, 2, 255})
        Assert.Equal("text", Registry.GetString(HKCU, Key, "S"))
        ' Raw UTF-16 bytes ending in a null, written as REG_SZ, read back as the same text, so
        ' GetString drops the terminator.
        Registry.SetValue(HKCU, Key, "Z", Text.Encoding.Unicode.GetBytes("text" & vbNullChar), Registry.REG_SZ)
        Assert.Equal("text", Registry.GetString(HKCU, Key, "Z"))
        ' The expandable string comes back as raw UTF-16 bytes with no terminator, and %TEMP% is
        ' left unexpanded.
        Assert.Equal(Text.Encoding.Unicode.GetBytes("%TEMP%"), Registry.GetValue(HKCU, Key, "E"))
        Assert.Equal({"a", "b"}, Registry.GetStringMulti(HKCU, Key, "M"))
        Assert.Equal(-7, Registry.GetInt(HKCU, Key, "I"))
        Assert.Equal(New Byte() {1, 2, 255}, Registry.GetBinary(HKCU, Key, "B"))
        Assert.True(Registry.ExisteValor(HKCU, Key, "B"))
    End Sub

    <Fact>
    Public Sub WritesNeedAKeyAndDataAndMissingValuesReadEmpty()
        ' Writing under a key that was never created is dropped and does not create the key.
        Registry.SetString(HKCU, Key, "S", "lost")
        Assert.False(Registry.ExisteClave(HKCU, Key))
        Registry.CreateKey(HKCU, Key)
        Registry.SetString(HKCU, Key, "S", "kept")
        ' An empty string write is ignored, so the earlier "kept" survives.
        Registry.SetString(HKCU, Key, "S", "")
        Assert.Equal("kept", Registry.GetString(HKCU, Key, "S"))
        Assert.False(Registry.ExisteValor(HKCU, Key, "Missing"))
        Assert.Equal("", Registry.GetString(HKCU, Key, "Missing"))
        Assert.Equal(0, Registry.GetInt(HKCU, Key, "Missing"))
        Assert.Null(Registry.GetBinary(HKCU, Key, "Missing"))
        Assert.Empty(Registry.GetStringMulti(HKCU, Key, "Missing"))
    End Sub

    <Fact>
    Public Sub ListsAreSortedWithNamesTypesAndData()
        Registry.CreateKey(HKCU, Key & "\b")
        Registry.CreateKey(HKCU, Key & "\a")
        Registry.SetInt(HKCU, Key, "z", 5)
        Registry.SetString(HKCU, Key, "y", "hi")
        ' A 600-byte value whose last byte is 7 checks that long data is listed whole, down to its
        ' final byte.
        Dim long600(599) As Byte
        long600(599) = 7
        Registry.SetBinary(HKCU, Key, "x", long600)
        Assert.Equal({"a", "b"}, Registry.ListKeys(HKCU, Key))
        Dim values() As Registry.valor_registro = Registry.ListValues(HKCU, Key)
        ' Values come back sorted by name even though they were written as z, y, x.
        Assert.Equal({"x", "y", "z"}, values.Select(Function(v) v.nombre))
        Assert.Equal({Registry.REG_BINARY, Registry.REG_SZ, Registry.REG_DWORD}, values.Select(Function(v) v.tipo))
        Assert.Equal(long600, values(0).data)
        Assert.Equal(Text.Encoding.Unicode.GetBytes("hi"), values(1).data)
        Assert.Equal(BitConverter.GetBytes(5), values(2).data)
        ' Each listing closes the key it opened, so the device's handles do not run out.
        For i As Integer = 1 To 300
            Assert.NotNull(Registry.ListKeys(HKCU, Key))
            Assert.NotNull(Registry.ListValues(HKCU, Key))
        Next
        ' A missing key lists as Nothing rather than as an empty array.
        Assert.Null(Registry.ListKeys(HKCU, "Software\Missing"))
    End Sub

    <Fact>
    Public Sub ValuesTurnIntoTextAndSavedTextBackIntoTheSameBytes()
        Dim multi As Registry.valor_registro = Value(Registry.REG_MULTI_SZ, Text.Encoding.Unicode.GetBytes("a" & vbNullChar & "b" & vbNullChar & vbNullChar))
        ' Multi-string parts are joined by " || "; binary shows as spaced two-digit uppercase hex,
        ' so bytes 10 and 255 give "0A FF".
        Assert.Equal("a || b", Registry.ValorRegistroACadena(multi))
        Assert.Equal("0A FF", Registry.ValorRegistroACadena(Value(Registry.REG_BINARY, New Byte() {10, 255})))
        ' A multi-string, a negative DWORD and a plain string must each survive the trip through
        ' the saved text form byte for byte.
        For Each v As Registry.valor_registro In {multi, Value(Registry.REG_DWORD, BitConverter.GetBytes(-5)), Value(Registry.REG_SZ, Text.Encoding.Unicode.GetBytes("hi"))}
            Dim saved As String = Registry.ValorRegistroACadenaGuardar(v)
            Assert.Equal(v.data, Registry.CadenaGuardarAValorRegistro(v.nombre, v.tipo, saved).data)
        Next
    End Sub
End Class
