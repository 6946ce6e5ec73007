' Builds and shows a modal message box from SAL-style parts. Buttons are first registered in a
' shared table of caption and return-value pairs, then ShowDialog lays out a form with the
' message, an icon and one button per requested slot. Each button keeps its return value in Tag;
' the click handler copies that value to the shared form's Tag and closes the form. ShowDialog
' reads the value back once the modal call returns, so both depend on the same shared form field.
Imports Elmerio.TD.Runtime.Wpf

Namespace Windows

Public Class VisMessageBox

    Friend Property LabelType As String
    Friend Property ReturnType As Long

    ''' <summary>
    ''' One slot of the button table; a slot whose LabelType is Nothing counts as free.
    ''' </summary>
    Structure VisMsgBox
        Dim LabelType As String
        Dim ReturnType As Long
    End Structure

    Private Shared frmMsgBox As Emulation.Form
    'Variables used to define MsgBox Class
    Friend Shared ArryVisMsgBox() As VisMsgBox
    Const BUTTON_HEIGHT = 25
    Const BUTTON_WIDTH = 50
    Const BUTTON_SPACE = 20
    Private Shared MBF_IconAsterisk As Integer = 65536
    Private Shared MBF_IconHand As Integer = 131072
    Private Shared MBF_IconQuestion As Integer = 262144
    Private Shared MBF_IconExclamation As Integer = 524288

    ''' <summary>
    ''' Reuses the first free slot below the upper bound; otherwise it grows the array by one and
    ''' fills the old upper bound, so one empty slot stays at the end. On the first call the array
    ''' is Nothing, so it becomes two slots and button 0 is filled; the second call finds slot 0
    ''' taken, grows to three slots and returns 1.
    ''' </summary>
    Public Shared Function VisMessageLoadButton(ByVal sLabel As String, ByVal nReturn As Long) As Integer

        Dim i As Integer
        Dim MB As VisMsgBox
        Dim Retval As Boolean
        Dim RetBtnNum As Integer
        Dim upperBound As Integer

        If Not ArryVisMsgBox Is Nothing Then
            upperBound = ArryVisMsgBox.GetUpperBound(0)
            For i = 0 To upperBound - 1
                If ArryVisMsgBox(i).LabelType Is Nothing Then
                    MB.ReturnType = nReturn
                    MB.LabelType = sLabel
                    ArryVisMsgBox(i) = MB
                    Retval = True
                    RetBtnNum = i
                    Exit For
                End If
            Next
        End If

        If Retval = False Then
            ReDim Preserve ArryVisMsgBox(upperBound + 1)
            MB.ReturnType = nReturn
            MB.LabelType = sLabel
            ArryVisMsgBox(upperBound) = MB
            RetBtnNum = upperBound
        Else
            'do nothing
        End If

        Return RetBtnNum

    End Function

    Public Shared Function VisMessageFreeButton(ByVal nBtn As Long) As Boolean

        Dim upperBound As Integer
        Dim MB As VisMsgBox

        upperBound = ArryVisMsgBox.GetUpperBound(0)

        If nBtn > upperBound Or nBtn < 0 Then
            Return False
        Else
            ' Writing a default structure leaves LabelType Nothing, which VisMessageLoadButton
            ' treats as a free slot to reuse.
            ArryVisMsgBox(nBtn) = MB
        End If

        Return True

    End Function

    ''' <summary>
    ''' Resolves the resource handle first; the Object overload then receives whatever the resource
    ''' is rather than the original integer.
    ''' </summary>
    Public Shared Function ShowDialog(ByVal sMsgText As String, ByVal sCaption As String, ByVal hPicIcon As Integer, ByVal hBtnHandles As Elmerio.TD.Runtime.SalSystem.SalNumericArray(Of Elmerio.TD.Runtime.SalSystem.SalDecimal), ByVal nNumButtons As Long) As Long
        Return ShowDialog(sMsgText, sCaption, SalResource.GetResource(hPicIcon), hBtnHandles, nNumButtons)
    End Function

    Public Shared Function ShowDialog(ByVal sMsgText As String, ByVal sCaption As String, ByVal hPicIcon As Object, ByVal hBtnHandles As Elmerio.TD.Runtime.SalSystem.SalNumericArray(Of Elmerio.TD.Runtime.SalSystem.SalDecimal), ByVal nNumButtons As Long) As Long

        Dim vMsg As Emulation.Label
        Dim vPic As Emulation.PictureBox
        Dim vMsgIcon As New Emulation.PictureBox
        Dim canvas As Emulation.SalCanvas
        Dim Retval As Boolean
        Dim RetButton As Long
        Dim xLoc As Integer
        Dim i As Integer
        Dim vBtn As Emulation.Button
        Dim sIcon As System.Drawing.Icon
        Dim nBtnChoice As Long
        Dim MsgIcon As Object
        Dim nHighestBtn As Integer
        Dim nUpperBound As SalSystem.SalLong
        Dim f As System.Drawing.Font = New System.Drawing.Font("BoldText", 10, System.Drawing.FontStyle.Bold)

        Dim j As Integer

        If TypeOf hPicIcon Is Integer Then MsgIcon = SalResource.GetResource(CInt(hPicIcon))

        frmMsgBox = New Emulation.Form

        frmMsgBox.Height = 175
        frmMsgBox.Text = sCaption
        canvas = New Emulation.SalCanvas
        frmMsgBox.Content = canvas

        xLoc = 35

        ' Buttons sit 90 apart (width 50 plus two spaces of 20), while each button is 70 wide.
        ' With two buttons the left edges are 35 and 125, xLoc ends at 215 and the form is 265
        ' wide.
        For i = 0 To nNumButtons - 1
            vBtn = New Emulation.Button
            AddHandler vBtn.Click, AddressOf myClickFunction

            vBtn.Height = BUTTON_HEIGHT
            vBtn.Width = BUTTON_WIDTH + 20
            vBtn.Left = xLoc
            vBtn.Top = 100
            vBtn.BackColor = System.Drawing.Color.LightGray
            vBtn.Font = f

            hBtnHandles.GetUpperBound(0, nUpperBound)
            nHighestBtn = CInt(nUpperBound.Value)
            ' A button is shown only when hBtnHandles reaches index i; it takes caption and return
            ' value from table slot i, then from the slot named by hBtnHandles(i) unless that
            ' entry is -1.
            If nHighestBtn >= i Then
                For j = 0 To nHighestBtn
                    vBtn.Text = ArryVisMsgBox(i).LabelType
                    vBtn.Tag = ArryVisMsgBox(i).ReturnType
                    Retval = True
                    Exit For
                Next
                If hBtnHandles.Item(i) <> -1 Then
                    vBtn.Text = ArryVisMsgBox(CInt(hBtnHandles.Item(i))).LabelType
                    vBtn.Tag = ArryVisMsgBox(CInt(hBtnHandles.Item(i))).ReturnType
                End If
            End If
            ' Buttons past the handle array's upper bound are dropped, but their width still
            ' counts toward the form.
            If Retval = True Then
                canvas.Children.Add(vBtn)
            Else
                vBtn = Nothing
            End If
            Retval = False

            xLoc = xLoc + BUTTON_WIDTH + BUTTON_SPACE + BUTTON_SPACE
        Next

        ' A picture box supplies its image directly; an integer is matched against the four icon
        ' flags to pick a system icon.
        If TypeOf hPicIcon Is Emulation.PictureBox Then
            vPic = CType(hPicIcon, Emulation.PictureBox)
            vMsgIcon.Image = vPic.Image
        ElseIf TypeOf hPicIcon Is Integer Then
            nBtnChoice = CType(hPicIcon, Integer)
            If nBtnChoice = MBF_IconAsterisk Then
                sIcon = System.Drawing.SystemIcons.Asterisk
            ElseIf nBtnChoice = MBF_IconHand Then
                sIcon = System.Drawing.SystemIcons.Hand
            ElseIf nBtnChoice = MBF_IconQuestion Then
                sIcon = System.Drawing.SystemIcons.Question
            ElseIf nBtnChoice = MBF_IconExclamation Then
                sIcon = System.Drawing.SystemIcons.Exclamation
            End If
            vMsgIcon.Image = sIcon.ToBitmap
        End If

        vMsg = New Emulation.Label
        vMsg.Text = sMsgText
        vMsg.Width = 200
        vMsg.Left = 60
        vMsg.Top = 50
        vMsg.Font = f

        canvas.Children.Add(vMsg)

        vMsgIcon.Left = 20
        vMsgIcon.Top = 40
        canvas.Children.Add(vMsgIcon)
        frmMsgBox.MinimizeBox = False
        frmMsgBox.MaximizeBox = False
        frmMsgBox.ControlBox = False
        frmMsgBox.BackColor = System.Drawing.Color.White
        frmMsgBox.FormBorderStyle = Emulation.FormBorderStyle.FixedDialog
        frmMsgBox.Width = xLoc + BUTTON_WIDTH
        frmMsgBox.CenterToScreen()
        frmMsgBox.IsTopLevelGrid = True
        frmMsgBox.StartPosition = Emulation.StartPosition.CenterScreen
        frmMsgBox.ShowDialog()
        ' Tag holds the clicked button's return value, written by myClickFunction.
        RetButton = CLng(frmMsgBox.Tag)
        f.Dispose()

        Return RetButton

    End Function

    ''' <summary>
    ''' Relies on ShowDialog having set frmMsgBox; the value travels through the form's Tag because
    ''' the handler has no other link back to the caller.
    ''' </summary>
    Protected Shared Sub myClickFunction(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim b As Emulation.Button
        Dim RetVal As Long
        Dim theButton As System.Windows.FrameworkElement = CType(sender, System.Windows.FrameworkElement)
        b = CType(theButton, Emulation.Button)
        RetVal = CLng(theButton.Tag)
        theButton = CType(frmMsgBox, System.Windows.FrameworkElement)
        theButton.Tag = RetVal
        frmMsgBox.Close()

    End Sub

End Class

End Namespace
