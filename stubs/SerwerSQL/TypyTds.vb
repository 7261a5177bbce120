' Typy danych TDS: odczyt parametrów RPC od SqlClient i zapis kolumn oraz wartości wyników.
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Module TypyTds
    Private ReadOnly Poczatek1900 As New DateTime(1900, 1, 1)

    ''' <summary>Czyta TYPE_INFO i wartość parametru od pozycji p (przesuwa p) jako parametr Npgsql z typem.</summary>
    Public Function CzytajParametr(d() As Byte, ByRef p As Integer, Nazwa As String) As NpgsqlParameter
        Dim Typ As Byte = d(p) : p += 1
        Dim Par As New NpgsqlParameter With {.ParameterName = Nazwa, .Value = DBNull.Value}
        Select Case Typ
            Case &H26, &H68, &H6D, &H6F, &H6E
                p += 1
                Dim Dl As Integer = d(p) : p += 1
                Par.NpgsqlDbType = Choose(Array.IndexOf(New Byte() {&H26, &H68, &H6D, &H6F, &H6E}, Typ) + 1, NpgsqlDbType.Integer, NpgsqlDbType.Boolean, NpgsqlDbType.Double, NpgsqlDbType.Timestamp, NpgsqlDbType.Numeric)
                If Typ = &H26 And Dl = 8 Then Par.NpgsqlDbType = NpgsqlDbType.Bigint
                If Dl > 0 Then
                    Select Case Typ
                        Case &H26 : Par.Value = If(Dl = 8, BitConverter.ToInt64(d, p), If(Dl = 4, BitConverter.ToInt32(d, p), If(Dl = 2, CInt(BitConverter.ToInt16(d, p)), CInt(d(p)))))
                        Case &H68 : Par.Value = d(p) <> 0
                        Case &H6D : Par.Value = If(Dl = 8, BitConverter.ToDouble(d, p), CDbl(BitConverter.ToSingle(d, p)))
                        Case &H6E : Par.Value = CDec((CLng(BitConverter.ToInt32(d, p)) << 32) Or BitConverter.ToUInt32(d, p + 4)) / 10000D
                        Case &H6F
                            If Dl = 8 Then
                                Par.Value = Poczatek1900.AddDays(BitConverter.ToInt32(d, p)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(d, p + 4) * 10 / 3.0))
                            Else
                                Par.Value = Poczatek1900.AddDays(BitConverter.ToUInt16(d, p)).AddMinutes(BitConverter.ToUInt16(d, p + 2))
                            End If
                    End Select
                End If
                p += Dl
            Case &H6A, &H6C
                Dim Skala As Integer = d(p + 2) : p += 3
                Dim Dl As Integer = d(p) : p += 1
                Par.NpgsqlDbType = NpgsqlDbType.Numeric
                If Dl > 0 Then
                    Dim Wartosc As Decimal = New Decimal(BitConverter.ToInt32(d, p + 1), If(Dl > 5, BitConverter.ToInt32(d, p + 5), 0), If(Dl > 9, BitConverter.ToInt32(d, p + 9), 0), d(p) = 0, CByte(Skala))
                    Par.Value = Wartosc
                End If
                p += Dl
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim Maks As Integer = BitConverter.ToUInt16(d, p) : p += 2
                Dim Tekst As Boolean = Typ <> &HA5 And Typ <> &HAD
                If Tekst Then p += 5
                Dim Bajty() As Byte = Nothing
                If Maks = &HFFFF Then
                    If BitConverter.ToUInt64(d, p) <> UInt64.MaxValue Then
                        Dim Bufor As New IO.MemoryStream : p += 8
                        Do
                            Dim Kawalek As Integer = BitConverter.ToInt32(d, p) : p += 4
                            If Kawalek = 0 Then Exit Do
                            Bufor.Write(d, p, Kawalek) : p += Kawalek
                        Loop
                        Bajty = Bufor.ToArray()
                    Else
                        p += 8
                    End If
                Else
                    Dim Dl As Integer = BitConverter.ToUInt16(d, p) : p += 2
                    If Dl <> &HFFFF Then Bajty = New Byte(Dl - 1) {} : Array.Copy(d, p, Bajty, 0, Dl) : p += Dl
                End If
                Par.NpgsqlDbType = If(Tekst, NpgsqlDbType.Varchar, NpgsqlDbType.Bytea)
                If Bajty IsNot Nothing Then Par.Value = If(Not Tekst, Bajty, If(Typ = &HE7 Or Typ = &HEF, Encoding.Unicode.GetString(Bajty), Encoding.GetEncoding(1252).GetString(Bajty)))
            Case Else
                ' Any other parameter type, such as uniqueidentifier or datetime2, is refused
                ' here, although SQL Server accepts it.
                Throw New NotSupportedException("Nieobsługiwany typ parametru TDS 0x" & Hex(Typ))
        End Select
        Return Par
    End Function

    Private Function Skala(Tabela As DataTable, Kol As Integer) As Byte
        Dim Ep As PropertyCollection = Tabela.Columns(Kol).ExtendedProperties
        If Not Ep.ContainsKey("skala") Then
            Dim s As Integer = 0
            For Each r As DataRow In Tabela.Rows
                If Not IsDBNull(r(Kol)) Then s = Math.Max(s, (Decimal.GetBits(CDec(r(Kol)))(3) >> 16) And &HFF)
            Next
            Ep("skala") = CByte(s)
        End If
        Return CByte(Ep("skala"))
    End Function

    ''' <summary>TYPE_INFO kolumny według typu .NET wyniku z PostgreSQL.</summary>
    Public Sub ZapiszTyp(W As IO.Stream, Typ As Type, Tabela As DataTable, Kol As Integer, Kolacja() As Byte)
        Select Case Type.GetTypeCode(Typ)
            Case TypeCode.Boolean : W.Write({&H68, 1}, 0, 2)
            Case TypeCode.Int16 : W.Write({&H26, 2}, 0, 2)
            Case TypeCode.Int32 : W.Write({&H26, 4}, 0, 2)
            Case TypeCode.Int64 : W.Write({&H26, 8}, 0, 2)
            Case TypeCode.Single, TypeCode.Double : W.Write({&H6D, 8}, 0, 2)
            ' Every decimal column is declared with precision 38 and the largest scale found among
            ' its values, while SQL Server sends the column's declared precision and scale.
            Case TypeCode.Decimal : W.Write({&H6A, 17, 38, Skala(Tabela, Kol)}, 0, 4)
            Case TypeCode.DateTime : W.Write({&H6F, 8}, 0, 2)
            ' Text is always declared as nvarchar(4000) and other types as varbinary(8000), and
            ' ZapiszWartosc cuts values to those sizes, whereas SQL Server streams longer max-type
            ' values in full.
            Case TypeCode.String : W.Write({&HE7, &H40, &H1F}, 0, 3) : W.Write(Kolacja, 0, 5)
            Case Else : W.Write({&HA5, &H40, &H1F}, 0, 3)
        End Select
    End Sub

    Public Sub ZapiszWartosc(W As IO.Stream, v As Object, Tabela As DataTable, Kol As Integer)
        Dim Typ As Type = Tabela.Columns(Kol).DataType
        Dim Bajty() As Byte
        Select Case Type.GetTypeCode(Typ)
            Case TypeCode.String, TypeCode.Boolean, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal, TypeCode.DateTime
                If IsDBNull(v) Then
                    If Typ Is GetType(String) Then W.Write({&HFF, &HFF}, 0, 2) Else W.WriteByte(0)
                    Return
                End If
        End Select
        Select Case Type.GetTypeCode(Typ)
            Case TypeCode.Boolean : Bajty = {1, If(CBool(v), 1, 0)}
            Case TypeCode.Int16 : Bajty = {2} : Bajty = Bajty.Concat(BitConverter.GetBytes(CShort(v))).ToArray()
            Case TypeCode.Int32 : Bajty = {4} : Bajty = Bajty.Concat(BitConverter.GetBytes(CInt(v))).ToArray()
            Case TypeCode.Int64 : Bajty = {8} : Bajty = Bajty.Concat(BitConverter.GetBytes(CLng(v))).ToArray()
            Case TypeCode.Single, TypeCode.Double : Bajty = {8} : Bajty = Bajty.Concat(BitConverter.GetBytes(CDbl(v))).ToArray()
            Case TypeCode.Decimal
                Dim Calkowita As Decimal = Decimal.Truncate(Math.Abs(CDec(v)) * CDec(10 ^ Skala(Tabela, Kol)))
                Dim Bity() As Integer = Decimal.GetBits(Calkowita)
                Bajty = {17, If(CDec(v) < 0, 0, 1)}
                Bajty = Bajty.Concat(BitConverter.GetBytes(Bity(0))).Concat(BitConverter.GetBytes(Bity(1))).Concat(BitConverter.GetBytes(Bity(2))).Concat(New Byte(3) {}).ToArray()
            Case TypeCode.DateTime
                Dim Data As DateTime = CDate(v)
                Bajty = {8} : Bajty = Bajty.Concat(BitConverter.GetBytes(CInt((Data.Date - Poczatek1900).TotalDays))).Concat(BitConverter.GetBytes(CUInt(Math.Round(Data.TimeOfDay.TotalMilliseconds * 3 / 10)))).ToArray()
            Case TypeCode.String
                Dim Tekst() As Byte = Encoding.Unicode.GetBytes(Left(CStr(v), 4000))
                Bajty = BitConverter.GetBytes(CUShort(Tekst.Length)).Concat(Tekst).ToArray()
            Case Else
                If IsDBNull(v) Then
                    Bajty = {&HFF, &HFF}
                Else
                    Dim Dane() As Byte = CType(v, Byte())
                    Bajty = BitConverter.GetBytes(CUShort(Math.Min(Dane.Length, 8000))).Concat(Dane.Take(8000)).ToArray()
                End If
        End Select
        W.Write(Bajty, 0, Bajty.Length)
    End Sub
End Module
