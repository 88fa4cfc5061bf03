Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' Each test works in a fresh current folder, where the code's whole Windows paths name single
' entries, and with no HKCU\Software\Peltavio key.
Public Class SetupTests

    Const Data As String = "C:\WINDOWS\dfdilahCR"
    Const Master As String = "C:\WINDOWS\lrdilah\dfdilahCR"
    Const CodePattern As String = "^\d4\d{6}0\d$"

    Public Sub New()
        ' Each test gets its own empty temporary folder as the current directory, so the fixed
        ' paths in Data and Master land there and no test sees another test's files.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        ' Passing False lets the delete succeed when the key is absent, so every test starts with
        ' no stored code.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Peltavio", False)
    End Sub

    Private Shared Function StoredCode() As String
        ' If Main was never created, OpenSubKey returns Nothing and this line throws, so a test
        ' fails when setup stored no code.
        Return Registry.CurrentUser.OpenSubKey("Software\Peltavio\Main").GetValue("Add")
    End Function

    <Fact>
    Public Sub RandomDigitsGivesThatManyDigitsOnlyForOneToNine()
        For length As Short = 1 To 9
            Assert.Matches("^\d{" & length & "}$", CStr(Module1.RandomDigits(length)))
        Next
        ' Lengths outside one to nine give Nothing rather than a shorter or longer number.
        Assert.Null(Module1.RandomDigits(0))
        Assert.Null(Module1.RandomDigits(10))
        ' Rnd(-1) puts the generator back in one fixed state, as at each start; the draws must
        ' still differ.
        Rnd(-1)
        Dim first As Object = Module1.RandomDigits(9)
        ' The pause separates the two calls in time, and the assertion needs them to differ even
        ' though Rnd(-1) reset the generator before each one.
        Threading.Thread.Sleep(50)
        Rnd(-1)
        Assert.NotEqual(first, Module1.RandomDigits(9))
    End Sub

    <Fact>
    Public Sub SpecialSetupRestoresMissingFilesAndKeepsTheUsers()
        Dim names() As String = {"dfdhlpCR.txt", "dfdstgsCR.txt",
            "mstrlstsCR\drgsCR.txt", "mstrlstsCR\llnsssCR.txt", "mstrlstsCR\llrgsCR.txt", "mstrlstsCR\mdclprctcsCR.txt",
            "mstrlstsCR\mmnztnsCR.txt", "mstrlstsCR\trtmntsCR.txt", "mstrlstsCR\tstsCR.txt",
            "fmllstsCR\dctrsCR.txt", "fmllstsCR\drgsCR.txt", "fmllstsCR\llnsssCR.txt", "fmllstsCR\llrgsCR.txt",
            "fmllstsCR\mdclfcltsCR.txt", "fmllstsCR\mdclprctcsCR.txt", "fmllstsCR\mmnztnsCR.txt",
            "fmllstsCR\trtmntsCR.txt", "fmllstsCR\tstsCR.txt"}
        Directory.CreateDirectory(Data)
        For Each name As String In names
            ' Each master file is written under Master's name joined with a backslash, with no
            ' folders created for it.
            File.WriteAllText(Master & "\" & name, "master " & name)
        Next
        File.WriteAllText(Data & "\mstrlstsCR\drgsCR.txt", "mine")

        Module1.SpecialSetup()

        For Each name As String In names
            Dim expected As String = If(name = "mstrlstsCR\drgsCR.txt", "mine", "master " & name)
            Assert.Equal(expected, File.ReadAllText(Data & "\" & name))
        Next
        Dim code As String = StoredCode()
        Assert.Matches(CodePattern, code)
        ' A second run must leave the stored code as it is, not draw a new one.
        Module1.SpecialSetup()
        Assert.Equal(code, StoredCode())
    End Sub

    <Fact>
    Public Sub FirstInstallCopiesTheListsAndEraseCopiesAnew()
        Dim copied() As String = {"dfdhlpCR.txt", "dfdstgsCR.txt", "fmllstsCR/dctrsCR.txt", "mstrlstsCR/drgsCR.txt"}
        ' The extra "other" folder is not in the copied list, and after Main it must exist in
        ' neither Master nor Data.
        For Each name As String In copied.Concat({"other/x.txt"})
            Dim target As String = Path.Combine(Master, name)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.WriteAllText(target, name)
        Next

        Module1.Main()

        For Each name As String In copied
            Assert.Equal(name, File.ReadAllText(Path.Combine(Data, name)))
        Next
        Assert.False(Directory.Exists(Path.Combine(Master, "other")))
        Assert.False(Directory.Exists(Path.Combine(Data, "other")))
        Dim code As String = StoredCode()
        Assert.Matches(CodePattern, code)

        ' NormalSetup must remove the file the user added, restore the file they deleted from
        ' Master, and keep the stored code.
        File.WriteAllText(Path.Combine(Data, "mine.txt"), "mine")
        File.Delete(Path.Combine(Data, "dfdhlpCR.txt"))
        Module1.NormalSetup()
        Assert.False(File.Exists(Path.Combine(Data, "mine.txt")))
        Assert.Equal("dfdhlpCR.txt", File.ReadAllText(Path.Combine(Data, "dfdhlpCR.txt")))
        Assert.Equal(code, StoredCode())
    End Sub

End Class
