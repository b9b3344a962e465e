Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Public MustInherit Class SerialAdapter
    ''' <summary>
    ''' Produces BinaryFormatter bytes. Every object in the graph must be serializable or Serialize
    ''' throws.
    ''' </summary>
    Public Shared Function Serialize(ByVal ObjectToSerialize As Object) As Byte()
        Dim BinaryFormat As New BinaryFormatter
        Dim OutputStream As New MemoryStream
        BinaryFormat.Serialize(OutputStream, ObjectToSerialize)
        Return OutputStream.ToArray
    End Function

    Public Shared Function Serialize(ByVal ObjectToSerialize As Object, ByVal Filename As String) As FileInfo
        ' The file holds Base64 text of the bytes. DeSerialize(String) reverses this by reading
        ' the text and decoding it.
        Dim TempString As String = BytesToString(Serialize(ObjectToSerialize))
        If File.Exists(Filename) Then File.Delete(Filename)
        Dim SW As New StreamWriter(Filename)
        SW.Write(TempString)
        SW.Close()
        Return New FileInfo(Filename)
    End Function

    Public Shared Function DeSerialize(ByVal SerializedObject As Byte()) As Object
        Dim SerializedStream As New MemoryStream(SerializedObject)
        Dim BinaryFormat As New BinaryFormatter
        Return BinaryFormat.Deserialize(SerializedStream)
    End Function

    ''' <summary>
    ''' Expects a file written by Serialize(Object, String). A file of raw bytes is not Base64 and
    ''' fails inside FromBase64String.
    ''' </summary>
    Public Shared Function DeSerialize(ByVal SerializedObjectFile As String) As Object
        Dim SR As New StreamReader(SerializedObjectFile)
        Dim TempString As String = SR.ReadToEnd
        SR.Close()
        Return DeSerialize(StringToBytes(TempString))
    End Function

    Public Shared Function BytesToString(ByVal ByteArray As Byte()) As String
        Return Convert.ToBase64String(ByteArray)
    End Function

    Public Shared Function StringToBytes(ByVal ByteString As String) As Byte()
        Return Convert.FromBase64String(ByteString)
    End Function


End Class
