Imports System.IO
Imports Microsoft.Win32

Module Module1

    <STAThread()>
    Sub Main()

        ' Au lancement du programme
        ' 1 - On vérifie si oui ou non un dossier 'dfdilahCR' est présent dans C:\WINDOWS
        Dim message As MsgBoxResult
        ' Only the folder's presence decides between a first install and a reinstall. Its contents
        ' are not checked.
        If Not Directory.Exists("C:\WINDOWS\dfdilahCR") Then
            ' 2 - Si non, c'est qu'il s'agit d'une première installation, donc on crée une copie du dossier 'dfdilahCR'.
            NormalSetup()
        Else
            ' 3 - A partir d'ici, le dossier 'dfdilahCR' existe, donc on demande à l'utilisateur s'il veut conserver les fichiers.
            message = MsgBox("There are Health-Docs data files on this computer." & vbCrLf & "Do you want to keep these files?", MsgBoxStyle.YesNo, "Health-Docs")
            ' Yes keeps the data and only restores missing files.
            If message = MsgBoxResult.Yes Then
                SpecialSetup()
            End If
            If message = MsgBoxResult.No Then
                ' A second question follows: Yes erases the data and copies anew, No restores only
                ' missing files as above.
                message = MsgBox("All existing Health-Docs data files will be erased." & vbCrLf & "Do you want to proceed?", MsgBoxStyle.YesNo, "Health-Docs")
                If message = MsgBoxResult.Yes Then
                    NormalSetup()
                End If
                If message = MsgBoxResult.No Then
                    SpecialSetup()
                End If
            End If
        End If

    End Sub

    Sub NormalSetup()
        ' The live data folder is erased first, so user data is lost even when the master copy
        ' below is absent.
        If Directory.Exists("C:\WINDOWS\dfdilahCR") Then
            Directory.Delete("C:\WINDOWS\dfdilahCR", True)
        End If
        Dim i, NbFldr As Integer
        Dim FSOb As Object
        FSOb = CreateObject("Scripting.FileSystemObject")
        ' Without the master copy nothing is copied, and C:\WINDOWS\dfdilahCR stays deleted.
        If Directory.Exists("C:\WINDOWS\lrdilah\dfdilahCR") Then
            ' Dans un premier temps, on efface tous les répertoires et leurs fichiers contenus dans dfdilahCR, sauf 'fmllstsCR' et 'mstrlstsCR',
            Dim FoldCR() As String = Directory.GetDirectories("C:\WINDOWS\lrdilah\dfdilahCR")
            ' UBound of an empty array is -1, so the loop then runs zero times.
            NbFldr = UBound(FoldCR)
            For i = 0 To NbFldr
                ' Folders are deleted inside the master copy itself, so only fmllstsCR, mstrlstsCR
                ' and top-level files are copied. The match is exact and case-sensitive; Path.Combine
                ' joins the names as GetDirectories does.
                If FoldCR(i) <> Path.Combine("C:\WINDOWS\lrdilah\dfdilahCR", "fmllstsCR") And FoldCR(i) <> Path.Combine("C:\WINDOWS\lrdilah\dfdilahCR", "mstrlstsCR") Then
                    Directory.Delete(FoldCR(i), True)
                End If
            Next
            ' Puis ensuite on recopie le dossier 'dfdilahCR' avec ses fichiers et répertoires restants dans C:\WINDOWS
            FSOb.copyfolder("C:\WINDOWS\lrdilah\dfdilahCR", "C:\WINDOWS\dfdilahCR")
        End If
        ' 3 - On vérifie si oui ou non le système a déjà attribué une valeur au Name 'Add' du Sub Key 'Main' de la clé de registre du programme
        Dim key, subkey As RegistryKey
        Dim str, str0 As String
        Dim aRand, bRand, cRand As Integer
        ' On crée une clé de registre pour le programme si elle n'existe pas déjà
        ' On crée un sous clé de registre pour le programme si elle n'existe pas déjà
        subkey = Registry.CurrentUser.CreateSubKey("Software\Peltavio\Main")
        key = Registry.CurrentUser.CreateSubKey("Software\Peltavio\Health-Docs")
        ' GetValue returns Nothing when "Add" is absent, and the test below also treats an empty
        ' string as absent. A stored code is never overwritten.
        str = subkey.GetValue("Add")
        ' On vérifie si la valeur 'Add' existe déjà sur la clé.
        If str = Nothing Then
            ' 4 - On donne un nombre au hasard à la valeur pour le Name 'Add'
            aRand = RandomDigits(1)
            bRand = RandomDigits(6)
            cRand = RandomDigits(1)
            ' With every draw succeeding the code has ten characters. For example, 3, 123456 and 7
            ' give "3412345607". A failed draw returns Nothing, which becomes 0 here.
            str0 = (aRand.ToString & "4" & bRand.ToString & "0" & cRand.ToString)
            subkey.SetValue("Add", str0)
        End If
    End Sub

    Sub SpecialSetup()
        ' Only missing files are copied, so existing user files are kept. File.Copy throws if the
        ' master file is missing.
        If Not File.Exists("C:\WINDOWS\dfdilahCR\dfdhlpCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\dfdhlpCR.txt", "C:\WINDOWS\dfdilahCR\dfdhlpCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\dfdstgsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\dfdstgsCR.txt", "C:\WINDOWS\dfdilahCR\dfdstgsCR.txt")
        End If

        ' File.Copy creates no directories, so mstrlstsCR and fmllstsCR must already exist in the
        ' target.
        If Not File.Exists("C:\WINDOWS\dfdilahCR\mstrlstsCR\drgsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\mstrlstsCR\drgsCR.txt", "C:\WINDOWS\dfdilahCR\mstrlstsCR\drgsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\mstrlstsCR\llnsssCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\mstrlstsCR\llnsssCR.txt", "C:\WINDOWS\dfdilahCR\mstrlstsCR\llnsssCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\mstrlstsCR\llrgsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\mstrlstsCR\llrgsCR.txt", "C:\WINDOWS\dfdilahCR\mstrlstsCR\llrgsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\mstrlstsCR\mdclprctcsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\mstrlstsCR\mdclprctcsCR.txt", "C:\WINDOWS\dfdilahCR\mstrlstsCR\mdclprctcsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\mstrlstsCR\mmnztnsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\mstrlstsCR\mmnztnsCR.txt", "C:\WINDOWS\dfdilahCR\mstrlstsCR\mmnztnsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\mstrlstsCR\trtmntsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\mstrlstsCR\trtmntsCR.txt", "C:\WINDOWS\dfdilahCR\mstrlstsCR\trtmntsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\mstrlstsCR\tstsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\mstrlstsCR\tstsCR.txt", "C:\WINDOWS\dfdilahCR\mstrlstsCR\tstsCR.txt")
        End If

        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\dctrsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\dctrsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\dctrsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\drgsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\drgsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\drgsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\llnsssCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\llnsssCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\llnsssCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\llrgsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\llrgsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\llrgsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\mdclfcltsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\mdclfcltsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\mdclfcltsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\mdclprctcsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\mdclprctcsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\mdclprctcsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\mmnztnsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\mmnztnsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\mmnztnsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\trtmntsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\trtmntsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\trtmntsCR.txt")
        End If
        If Not File.Exists("C:\WINDOWS\dfdilahCR\fmllstsCR\tstsCR.txt") Then
            File.Copy("C:\WINDOWS\lrdilah\dfdilahCR\fmllstsCR\tstsCR.txt", "C:\WINDOWS\dfdilahCR\fmllstsCR\tstsCR.txt")
        End If
        ' On crée une clé de registre pour le programme si elle n'existe pas déjà
        Dim key, subkey As RegistryKey
        ' On crée un sous clé de registre pour le programme si elle n'existe pas déjà
        subkey = Registry.CurrentUser.CreateSubKey("Software\Peltavio\Main")
        key = Registry.CurrentUser.CreateSubKey("Software\Peltavio\Health-Docs")
        ' As in NormalSetup, an "Add" code that is already stored is kept.
        Dim str As String = subkey.GetValue("Add")
        ' On vérifie si la valeur 'Add' existe déjà sur la clé.
        If str = Nothing Then
            Dim aRand, bRand, cRand As Integer
            Dim str0 As String
            ' 4 - On donne un nombre au hasard à la valeur pour le Name 'Add'
            aRand = RandomDigits(1)
            bRand = RandomDigits(6)
            cRand = RandomDigits(1)
            str0 = (aRand.ToString & "4" & bRand.ToString & "0" & cRand.ToString)
            subkey.SetValue("Add", str0)
        End If
    End Sub

    ''' <summary>
    ''' Returns lgChiffre random digits as a String. Returns Nothing when lgChiffre is outside 1 to
    ''' 9 or when all 100 tries miss.
    ''' </summary>
    Public Function RandomDigits(ByVal lgChiffre As Short) As Object
        Dim NbAlt As String
        Dim Pwr As Int32
        Dim i As Integer
        Select Case lgChiffre
            Case 1
                Pwr = 10
            Case 2
                Pwr = 100
            Case 3
                Pwr = 1000
            Case 4
                Pwr = 10000
            Case 5
                Pwr = 100000
            Case 6
                Pwr = 1000000
            Case 7
                Pwr = 10000000
            Case 8
                Pwr = 100000000
            Case 9
                Pwr = 1000000000
            Case Else
                GoTo exitfunc
        End Select

        ' For lgChiffre 6 about 90% of draws fit (900000 of 1000001 values), so 100 tries nearly
        ' always succeed. Randomize seeds Rnd from the clock, so each run draws anew.
        Randomize()
        For i = 1 To 100
            ' Rnd() lies in [0,1) and Math.Round uses banker's rounding, so values span 0 to Pwr.
            ' For lgChiffre 1, 0 to 9 fit and 10 is rejected.
            NbAlt = Math.Round(Rnd() * Pwr).ToString
            If NbAlt.Length = lgChiffre Then
                Return NbAlt
            End If
        Next
exitfunc:
    End Function

End Module
