' Stand-in for System.Management (WMI), a Windows host service: Mono's own throws NotImplementedException.
' It serves only what ralviLix.EncryptionClass calls: "SELECT * FROM Win32_Processor" gives one object
' per processor that /proc/cpuinfo lists, with a ProcessorId worked out from that processor's entries.
Namespace System.Management
    Public Class ManagementObjectSearcher
        Private m_strQuery As String

        Public Sub New(ByVal queryString As String)
            m_strQuery = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            If Not m_strQuery.EndsWith("FROM Win32_Processor", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("This stand-in serves only Win32_Processor: " & m_strQuery)
            End If
            Dim objProcessors As New List(Of ManagementObject)
            For Each strBlock As String In IO.File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim objEntries As New Dictionary(Of String, String)
                For Each strLine As String In strBlock.Split(CChar(vbLf))
                    Dim intColon As Integer = strLine.IndexOf(":")
                    If intColon > 0 Then objEntries(strLine.Substring(0, intColon).Trim()) = strLine.Substring(intColon + 1).Trim()
                Next
                If objEntries.ContainsKey("processor") Then
                    objProcessors.Add(New ManagementObject(New PropertyData("ProcessorId", ProcessorId(objEntries))))
                End If
            Next
            Return New ManagementObjectCollection(objProcessors)
        End Function

        ' x86: the CPUID signature (stepping, model, family, extended model and family);
        ' Arm: the main ID register (revision, part, architecture F, variant, implementer).
        Private Shared Function ProcessorId(ByVal objEntries As Dictionary(Of String, String)) As String
            Dim intSignature As Integer
            If objEntries.ContainsKey("CPU implementer") Then
                intSignature = Number(objEntries("CPU implementer")) << 24 Or Number(objEntries("CPU variant")) << 20 Or _
                    &HF0000 Or Number(objEntries("CPU part")) << 4 Or Number(objEntries("CPU revision"))
            Else
                Dim intFamily As Integer = Number(objEntries("cpu family"))
                Dim intModel As Integer = Number(objEntries("model"))
                intSignature = Math.Max(intFamily - 15, 0) << 20 Or (intModel >> 4) << 16 Or Math.Min(intFamily, 15) << 8 Or _
                    (intModel And &HF) << 4 Or Number(objEntries("stepping"))
            End If
            ' Only the eight hex digits of the signature come back here; on x86, Windows'
            ' ProcessorId has sixteen, with the CPUID feature flags ahead of these eight.
            Return intSignature.ToString("X8")
        End Function

        Private Shared Function Number(ByVal strValue As String) As Integer
            If strValue.StartsWith("0x") Then Return Convert.ToInt32(strValue.Substring(2), 16)
            Return Integer.Parse(strValue)
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits ObjectModel.ReadOnlyCollection(Of ManagementObject)

        Public Sub New(ByVal objItems As IList(Of ManagementObject))
            MyBase.New(objItems)
        End Sub
    End Class

    Public Class ManagementObject
        ''' <summary>
        ''' A plain array here, where the real ManagementObject's Properties is a
        ''' PropertyDataCollection that can also be looked up by name.
        ''' </summary>
        Public ReadOnly Properties As PropertyData()

        Public Sub New(ByVal ParamArray objProperties As PropertyData())
            Properties = objProperties
        End Sub
    End Class

    Public Class PropertyData
        Public ReadOnly Name As String
        Public ReadOnly Value As Object

        Public Sub New(ByVal strName As String, ByVal objValue As Object)
            Name = strName
            Value = objValue
        End Sub
    End Class
End Namespace
