Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class MainTests
    Const ClassKey = "System\CurrentControlSet\Control\Class\{4D36E972-E325-11CE-BFC1-08002BE10318}"
    Const Marvell = "pci\ven_11ab&dev_4363&subsys_9026104d"

    ''' <summary>
    ''' Points MONO_REGISTRY_PATH at a new random folder under the temp path before any test opens
    ''' the registry.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    End Sub

    ''' <summary>
    ''' Rebuilds the class key with one four-digit subkey per id, skipping Nothing entries so
    ''' indexes keep their gaps; for example, ids (a, Nothing, b) create 0000 and 0002. It then runs
    ''' the LanvaTra entry point and returns what it printed.
    ''' </summary>
    Private Shared Function RunMain(ParamArray ids() As String) As String
        Registry.LocalMachine.DeleteSubKeyTree(ClassKey, False)
        For n = 0 To ids.Length - 1
            If ids(n) IsNot Nothing Then Registry.LocalMachine.CreateSubKey(ClassKey & "\" & n.ToString("0000")).SetValue("ComponentId", ids(n))
        Next
        Dim out As New StringWriter(), old = Console.Out
        ' Console output is redirected only for the call, and the Finally block restores it even
        ' if the entry point throws.
        Console.SetOut(out)
        Try
            Reflection.Assembly.Load("LanvaTra").EntryPoint.Invoke(Nothing, Nothing)
        Finally
            Console.SetOut(old)
        End Try
        Return out.ToString()
    End Function

    Private Shared Function PnP(n As Integer) As Object
        Return Registry.LocalMachine.OpenSubKey(ClassKey & "\" & n.ToString("0000")).GetValue("PnPCapabilities")
    End Function

    <Fact>
    Public Sub SetsPnPCapabilitiesOnTheMatchingAdapterOnly()
        ' Marvell sits at index 2, and index 1 gets no subkey.
        Dim printed = RunMain("pci\ven_8086&dev_100e", Nothing, Marvell, "pci\ven_10ec&dev_8168")
        Assert.Equal("None Key" & Environment.NewLine, printed)
        Assert.Equal(RegistryValueKind.DWord, Registry.LocalMachine.OpenSubKey(ClassKey & "\0002").GetValueKind("PnPCapabilities"))
        ' The value is a DWord of 288, written only under 0002.
        Assert.Equal(288, PnP(2))
        Assert.Null(PnP(0))
        Assert.Null(PnP(3))
    End Sub

    <Fact>
    Public Sub WritesNothingWithoutTheMatchingAdapter()
        RunMain("pci\ven_8086&dev_100e", "pci\ven_10ec&dev_8168")
        Assert.Null(PnP(0))
        Assert.Null(PnP(1))
    End Sub
End Class
