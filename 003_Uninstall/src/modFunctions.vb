' Reads the program's command-line argument and acts on it. An argument starting with a brace goes
' to msiexec. One switch stores an encoded install date and adds a toolbox item, another opens a
' registration page, and a third removes a cached assembly folder and the toolbox item. The date
' encoding is a chain: Shift reorders characters, CreateByteArray takes their codes and a
' checksum, MixByteArray moves bits between neighbouring bytes, CreateCodeFromByteArray writes
' hex, and Decrypt with strCoStr regroups the hex into base-n digits. Each toolbox routine starts
' its own IDE automation instance and quits it in Finally.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports EnvDTE
Module modFunctions
	<STAThread()> _
	Public Sub Main()

		Dim sCode As String
		
		' Command returns everything after the program name as one string, so each switch must
		' match exactly, case included, with nothing else on the line.
		sCode = Interaction.Command()
		
		' A leading brace marks a product code, which is appended unquoted after msiexec /i.
		If Left(sCode, 1) = "{" Then
			CleanSelraVexWithCode(sCode)			
		Else
			If sCode = "/SetInstallationDate" Then
				SetSelraVexInstallationDate()
				' Runs after the date is stored; it returns at once if the library is not beside
				' this program.
				CreateFcellToolbox()
			ElseIf sCode = "/RegOnLine" Then 			
				OpenRegistrationWebPage()
			ElseIf sCode = "/GAC" Then 
				Dim d As String : Dim strTemp As String

				' From here on, any error in Main moves on to the next statement, so a failed
				' lookup or delete still lets DeleteToolboxItem run.
				On Error Resume Next
				strTemp = Space(256)
				GetWindowsDirectory(strTemp, 256)
				' The API writes a null-terminated path into the 256-space buffer; cutting at the
				' first Chr(0) drops the terminator and the padding.
				strTemp = strTemp.Substring(0, strTemp.IndexOf(Chr(0)))
				d = strTemp & "\Assembly\GAC\SelraVex"
				' Dir with the Directory attribute returns a non-empty name only when the folder
				' exists; the delete then removes it recursively.
				If Len(Dir(d, FileAttribute.Directory)) > 0 Then System.IO.Directory.Delete(d, true)
				DeleteToolboxItem()
			End If			
		End If 
		
	End Sub

    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    ''' <summary>
    ''' byBuff holds one byte per character, and byCode one more for the checksum. For the
    ''' 12-character date string that is 12 and 13 bytes, so 26 hex digits.
    ''' </summary>
    Private Function codeEnDeCode(ByVal strText As String, ByVal byBase As Byte) As String
        Dim sCode As String
        Dim byBuff() As Byte
        Dim byCode() As Byte
        Dim lLen As Integer

        lLen = Len(strText)
        ReDim byBuff(lLen - 1)
        ReDim byCode(lLen)

        sCode = Shift(strText)
        CreateByteArray(byBuff, byCode, sCode)
        MixByteArray(byBuff, byCode)
        sCode = CreateCodeFromByteArray(byCode)
        codeEnDeCode = Decrypt(sCode, lLen, byBase)
    End Function
    Private Function Decrypt(ByVal strText As String, ByVal lLen As Integer, ByVal byBase As Byte) As String
        Dim strRes As String
        Dim i As Integer
        Dim lResult As Integer

        strRes = "&H"
        ' The bound is (12*2+1)/5 = 5 for a 12-character input. Five groups of five digits use 25
        ' of the 26 hex digits. The unused last digit is the checksum byte's low nibble, which is
        ' always 0.
        For i = 1 To ((lLen * 2) + 1) / 5
            ' Prefixing &H makes Val read the group as hex; five digits are at most &HFFFFF =
            ' 1048575.
            lResult = Val(strRes & Mid(strText, ((i - 1) * 5) + 1, 5))

            Decrypt = Decrypt & strCoStr(lResult, byBase)
        Next
    End Function
    Private Function strCoStr(ByVal lVal As Integer, ByVal byBase As Byte) As String
        Dim lRest As Integer
        Dim sString As String
        Dim j As Integer
        Dim sTemp As Integer

        sString = ""
        lRest = lVal

        ' Four digits always suffice for base 35, since 35^4 = 1500625 exceeds 1048575. For 100
        ' the digits come out as 30, 2, 0, 0, giving "002U".
        For j = 1 To 4
            sTemp = lRest Mod byBase
            If sTemp < 10 Then
                sString = sTemp & sString
            Else
                ' Digits from 10 up become letters, 10 mapping to Chr(65) "A" through AddBase's
                ' 55.
                sString = Chr(sTemp + AddBase()) & sString
            End If
            lRest = (lRest - sTemp) \ byBase
        Next

        strCoStr = sString

    End Function

    Private Sub CleanSelraVexWithCode(ByVal sCode As String)
        Shell("msiexec /i " & sCode, AppWinStyle.NormalFocus, False)
    End Sub
    Private Sub OpenRegistrationWebPage()
        ' Process.Start hands the address to the shell, which opens it in the default browser.
        System.Diagnostics.Process.Start("http://secure.emetrix.com/order/product.asp?PID=58058822")
    End Sub

    Private Sub SetSelraVexInstallationDate()

        Dim oEnumValue As Object
        Dim keySubSelraVex As RegistryKey

        keySubSelraVex = Registry.LocalMachine.CreateSubKey("SOFTWARE\SelraVex Technologies\SelraVex for .NET")
        If Not (keySubSelraVex Is Nothing) Then
            oEnumValue = keySubSelraVex.GetValue("InstallationDate")
            ' The value is written only when absent, so reinstalling keeps the first recorded
            ' date.
            If (oEnumValue Is Nothing) Then
                Dim strDate As String
                ' Two trailing spaces make the text 12 characters, the length the hex grouping in
                ' Decrypt is sized for.
                strDate = Format(Now, "yyyy-MM-dd") + "  "
                strDate = codeEnDeCode(strDate, 35)
                keySubSelraVex.SetValue("InstallationDate", strDate)
            End If
            keySubSelraVex.Close()
            keySubSelraVex = Nothing
        End If
    End Sub
    Private Function Shift(ByVal strText As String) As String
        Dim i As Integer
        Dim lLen As Integer

        lLen = Len(strText)

        ' Odd positions are prepended and even ones appended; "abcd" becomes "cabd".
        For i = 1 To lLen
            If (i Mod 2 = 0) Then
                Shift = Shift & Mid(strText, i, 1)
            Else
                Shift = Mid(strText, i, 1) & Shift
            End If
        Next

    End Function

    Private Sub CreateByteArray(ByRef byFinal() As Byte, ByRef byCheck() As Byte, ByVal strText As String)
        Dim i As Integer
        Dim nSum As Integer

        For i = 1 To Len(strText)
            byFinal(i - 1) = Asc(Mid(strText, i, 1))
            nSum = nSum + byFinal(i - 1)
        Next i

        ' Only the low four bits of the code sum are kept, moved to the high nibble of the extra
        ' last byte; a sum of 600 gives 8, stored as &H80.
        byCheck(Len(strText)) = (nSum Mod 16) * 16
    End Sub
    Private Sub MixByteArray(ByRef byFinal() As Byte, ByRef byCheck() As Byte)
        Dim i As Integer
        Dim byRight As Byte
        Dim byOpt As Byte

        ' Each output byte is the inverse of the input's top five bits shifted down three, ORed
        ' with the previous input's low three bits shifted to the top. For "2" (&H32) the top part
        ' is 6 and 2*32 = 64 carries on.
        For i = 0 To UBound(byFinal)

            byRight = byOpt

            byOpt = (byFinal(i) And 7) * 32

            byCheck(i) = Not (CByte((byFinal(i) And &HF8) / 8) Or byRight)

        Next i

        ' The first byte had no carry, so the last byte's low bits go into its top three bits in
        ' the same inverted form.
        byCheck(0) = Not (Not byCheck(0) Or byOpt)

    End Sub
    Private Function CreateCodeFromByteArray(ByRef byCheck() As Byte) As String
        Dim i As Integer
        Dim strCode As String

        CreateCodeFromByteArray = ""
        For i = 0 To UBound(byCheck)
            strCode = Hex(byCheck(i))
            ' Padding keeps two digits per byte, so 5 becomes "05".
            CreateCodeFromByteArray = CreateCodeFromByteArray + Right("0" + strCode, 2)
        Next i
    End Function

    Private Function AddBase() As Object
        Dim OneTwo As Integer
        OneTwo = 65
        OneTwo = OneTwo - 10
        Return OneTwo
    End Function

    '
    ' Removes all toolbar SelraVex items.
    '
    Private Sub DeleteToolboxItem()

        ' Removes the toolbox items named Grid from the named tab, and the tab itself if one item
        ' or none is left.
        Dim SelraVexType As Type
        Dim oIDE As DTE
        Dim oToolTab As ToolBoxTab
        Dim oStandard As ToolBoxTab
        Dim oTabs As ToolBoxTabs
        Dim oToolItem As ToolBoxItem
        Dim oEx As Exception

        Try

            'Create an instance of Visual Studio.NET 2003 DTE
            'version number 7.1 is the version number of Visual Studio.NET 2003 
            SelraVexType = Type.GetTypeFromProgID("VisualStudio.DTE.7.1")

            If SelraVexType Is Nothing Then
                Return
            End If

            oIDE = CType(Activator.CreateInstance(SelraVexType), DTE)
            If oIDE Is Nothing Then
                Return
            End If

            ' The window found by this key is cast to ToolBox, so it must be the toolbox window.
            oTabs = CType(oIDE.Windows.Item("{B1E99781-AB81-11D0-B683-00AA00A3EE26}").Object, ToolBox).ToolBoxTabs

            oToolTab = Nothing
            For Each oStandard In oTabs
                If oStandard.Name = "SelraVex" Then
                    oToolTab = oStandard
                End If
            Next

            If Not oToolTab Is Nothing Then
                oToolTab.Activate()
                oIDE.ExecuteCommand("View.PropertiesWindow", String.Empty)
                For Each oToolItem In oToolTab.ToolBoxItems
                    If oToolItem.Name = "Grid" Then
                        oToolItem.Delete()
                    End If
                Next
                ' A tab left with one item or none is deleted.
                If oToolTab.ToolBoxItems.Count <= 1 Then
                    oToolTab.Delete()
                End If
            End If

            ' The empty Catch hides every failure, including a missing IDE; a started IDE is
            ' quit in Finally all the same.
        Catch oEx
        Finally
            Try
                ' Quitting the automation instance here also runs when the Try block returns
                ' early. The inner Try hides any failure while quitting.
                If Not oIDE Is Nothing Then oIDE.Application.Quit()
            Catch
            End Try
        End Try

    End Sub

    '
    ' Adds the item to the Toolbox.
    '
    Private Sub CreateFcellToolbox()
        Dim SelraVexLib As String = System.Windows.Forms.Application.StartupPath + "\SelraVex.dll"
        ' Nothing is added unless SelraVex.dll is next to this program, because the new item points
        ' at that path.
        If Len(Dir(SelraVexLib)) = 0 Then
            Return
        End If

        Dim SelraVexType As Type
        Dim oIDE As DTE
        Dim oToolTab As ToolBoxTab
        Dim oStandard As ToolBoxTab
        Dim oTabs As ToolBoxTabs
        Dim oToolItem As ToolBoxItem
        Dim oEx As Exception

        Try

            'Create an instance of Visual Studio.NET 2003 DTE
            'version number 7.1 is the version number of Visual Studio.NET 2003 
            SelraVexType = Type.GetTypeFromProgID("VisualStudio.DTE.7.1")

            If SelraVexType Is Nothing Then
                Return
            End If

            oIDE = CType(Activator.CreateInstance(SelraVexType), DTE)
            If oIDE Is Nothing Then
                Return
            End If

            oTabs = CType(oIDE.Windows.Item("{B1E99781-AB81-11D0-B683-00AA00A3EE26}").Object, ToolBox).ToolBoxTabs

            oToolTab = Nothing
            For Each oStandard In oTabs
                If oStandard.Name = "SelraVex" Then
                    oToolTab = oStandard
                End If
            Next

            ' A missing tab is created. An existing one first loses its old Grid items, so each
            ' run leaves a single Grid item that points at the current library path.
            If oToolTab Is Nothing Then
                oToolTab = oTabs.Add("SelraVex")
            Else
                For Each oToolItem In oToolTab.ToolBoxItems
                    If oToolItem.Name = "Grid" Then
                        oToolItem.Delete()
                    End If
                Next
            End If

            oToolTab.Activate()
            oIDE.ExecuteCommand("View.PropertiesWindow", "")
            oToolTab.ToolBoxItems.Add("Grid", SelraVexLib, vsToolBoxItemFormat.vsToolBoxItemFormatDotNETComponent)
        Catch oEx
        Finally
            Try
                If Not oIDE Is Nothing Then oIDE.Application.Quit()
            Catch
            End Try
        End Try

    End Sub

End Module
