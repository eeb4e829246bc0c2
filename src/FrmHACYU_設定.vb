Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' 設定: shows the printer of this program's screen definition file and writes a changed printer
''' back on 登録. Closing without 登録 changes nothing.
''' </summary>
Public Class FrmHACYU_設定
    Inherits Form

    Private txtプリンター As New TextBox With {.Location = New Point(100, 20), .Width = 300}
    Private WithEvents btn登録 As New Button With {.Text = "登録", .Location = New Point(325, 60)}
    Private mstrXml画面定義_File As String
    Private mXml画面定義 As mFrmH1114YS.XmlData
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    Private serializer As XmlSerializer = New XmlSerializer(GetType(mFrmH1114YS.XmlData))

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(420, 100)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(New Label With {.Text = "プリンター", .Location = New Point(10, 23), .AutoSize = True})
        Me.Controls.Add(txtプリンター)
        Me.Controls.Add(btn登録)
    End Sub

    Private Sub FrmHACYU_設定_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The path is the application folder joined to the definition file name held on the
        ' print-range form, so that form's mstr画面定義_File must be set before this dialog loads.
        mstrXml画面定義_File = gstrAPL_PATH & gFrmプリント範囲.mstr画面定義_File
        Using objStreamReader As New StreamReader(mstrXml画面定義_File, Shift_JIS)
            mXml画面定義 = CType(serializer.Deserialize(objStreamReader), mFrmH1114YS.XmlData)
        End Using
        ' The box starts with the printer read from the file, so pressing 登録 without typing writes
        ' back the value already there.
        txtプリンター.Text = mXml画面定義.Xmlプリンター
    End Sub

    Private Sub btn登録_Click(sender As Object, e As EventArgs) Handles btn登録.Click
        ' Only the printer field changes; every other field keeps the value read on Load, and the
        ' same serializer writes the whole object back.
        mXml画面定義.Xmlプリンター = txtプリンター.Text
        ' False makes the writer overwrite the file instead of appending, and it uses Shift_JIS,
        ' the encoding Load reads with.
        Using objStreamWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
            serializer.Serialize(objStreamWriter, mXml画面定義)
        End Using
        Me.Close()
    End Sub

End Class
