' Replacement of GallaTor.FastSerializer (another assembly of the larger program): a binary
' writer and reader with the Write.../Read... calls that Lordaren.Elevage makes. WriteObject and
' ReadObject carry Nothing, strings, numbers, dates and every ISerializable object (entities,
' collections, reference objects) through its GetObjectData and its (info, context) constructor.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization

Namespace GallaTor.FastSerializer

    Public NotInheritable Class SerializationWriter
        Implements IDisposable

        Private ReadOnly _Stream As New MemoryStream()
        Private ReadOnly _Writer As New BinaryWriter(_Stream)

        Public Function ToArray() As Byte()
            _Writer.Flush()
            Return _Stream.ToArray()
        End Function

        Public Sub Write(value As Boolean)
            _Writer.Write(value)
        End Sub

        Public Sub Write(value As Byte)
            _Writer.Write(value)
        End Sub

        Public Sub WriteOptimized(value As String)
            _Writer.Write(value IsNot Nothing)
            If value IsNot Nothing Then _Writer.Write(value)
        End Sub

        Public Sub WriteOptimized(value As Short)
            _Writer.Write(value)
        End Sub

        Public Sub WriteOptimized(value As Integer)
            _Writer.Write7BitEncodedInt(value)
        End Sub

        Public Sub WriteOptimized(value As Decimal)
            _Writer.Write(value)
        End Sub

        Public Sub WriteOptimized(value As Date)
            _Writer.Write(value.ToBinary())
        End Sub

        Public Sub WriteOptimized(value As DateOnly)
            _Writer.Write7BitEncodedInt(value.DayNumber)
        End Sub

        Public Sub WriteObject(value As Object)
            Select Case True
                Case value Is Nothing
                    _Writer.Write(CByte(0))
                Case TypeOf value Is String
                    _Writer.Write(CByte(1))
                    _Writer.Write(CStr(value))
                Case TypeOf value Is Integer
                    _Writer.Write(CByte(2))
                    _Writer.Write(CInt(value))
                Case TypeOf value Is Byte()
                    _Writer.Write(CByte(3))
                    Dim bytes = CType(value, Byte())
                    _Writer.Write7BitEncodedInt(bytes.Length)
                    _Writer.Write(bytes)
                Case TypeOf value Is ISerializable
                    _Writer.Write(CByte(4))
                    _Writer.Write(value.GetType().AssemblyQualifiedName)
                    Dim info As New SerializationInfo(value.GetType(), New FormatterConverter())
                    CType(value, ISerializable).GetObjectData(info, New StreamingContext(StreamingContextStates.Clone))
                    _Writer.Write7BitEncodedInt(info.MemberCount)
                    For Each entry In info
                        _Writer.Write(entry.Name)
                        WriteObject(entry.Value)
                    Next
                Case Else
                    Throw New NotSupportedException("Type non sérialisable : " & value.GetType().FullName)
            End Select
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Writer.Dispose()
        End Sub

    End Class

    Public NotInheritable Class SerializationReader
        Implements IDisposable

        Private ReadOnly _Reader As BinaryReader

        Public Sub New(data As Byte())
            _Reader = New BinaryReader(New MemoryStream(data))
        End Sub

        Public Function ReadBoolean() As Boolean
            Return _Reader.ReadBoolean()
        End Function

        Public Function ReadByte() As Byte
            Return _Reader.ReadByte()
        End Function

        Public Function ReadOptimizedString() As String
            Return If(_Reader.ReadBoolean(), _Reader.ReadString(), Nothing)
        End Function

        Public Function ReadOptimizedInt16() As Short
            Return _Reader.ReadInt16()
        End Function

        Public Function ReadOptimizedInt32() As Integer
            Return _Reader.Read7BitEncodedInt()
        End Function

        Public Function ReadOptimizedDecimal() As Decimal
            Return _Reader.ReadDecimal()
        End Function

        Public Function ReadOptimizedDateTime() As Date
            Return Date.FromBinary(_Reader.ReadInt64())
        End Function

        Public Function ReadOptimizedDateOnly() As DateOnly
            Return DateOnly.FromDayNumber(_Reader.Read7BitEncodedInt())
        End Function

        Public Function ReadObject() As Object
            Select Case _Reader.ReadByte()
                Case 0
                    Return Nothing
                Case 1
                    Return _Reader.ReadString()
                Case 2
                    Return _Reader.ReadInt32()
                Case 3
                    Return _Reader.ReadBytes(_Reader.Read7BitEncodedInt())
                Case Else
                    Dim objType = Type.GetType(_Reader.ReadString(), True)
                    Dim info As New SerializationInfo(objType, New FormatterConverter())
                    For i = 1 To _Reader.Read7BitEncodedInt()
                        Dim name = _Reader.ReadString()
                        Dim value = ReadObject()
                        info.AddValue(name, value, If(value Is Nothing, GetType(Object), value.GetType()))
                    Next
                    Dim ctx As New StreamingContext(StreamingContextStates.Clone)
                    Return Activator.CreateInstance(objType, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                                    Nothing, New Object() {info, ctx}, Nothing)
            End Select
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Reader.Dispose()
        End Sub

    End Class

End Namespace
