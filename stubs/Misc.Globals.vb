' Stand-in for the host's services: Process (hands a file or address to xdg-open, or lp for Verb "Print"), FileSys,
' Syscmd.Project (Exit; Update and OpenExcelTemplate only say that the vendor's update server and the template
' designer are not here), GetImage, ComputerId, InstalledPrinters (the system's CUPS list), Output,
' SpecialFolder.
Imports System.IO
Imports System.Windows.Forms

Namespace Foxtable
    Partial Public Module OO_00oOO
        Public ReadOnly Property FileSys As New FileSysCommands

        ''' <summary>An image of the project's images folder; a blank one when the file is missing.</summary>
        Public Function GetImage(name As String) As System.Drawing.Image
            Dim file = Xl.LocalPath(ProjectPath & "images/" & name)
            If Not System.IO.File.Exists(file) Then Return New System.Drawing.Bitmap(16, 16)
            Using ms As New MemoryStream(System.IO.File.ReadAllBytes(file))
                Return New System.Drawing.Bitmap(ms)
            End Using
        End Function

        ''' <summary>This computer's id: a hash of the system's machine id and the machine name.</summary>
        Public ReadOnly Property ComputerId As String
            Get
                Dim id = If(System.IO.File.Exists("/etc/machine-id"), System.IO.File.ReadAllText("/etc/machine-id").Trim(), "") & Environment.MachineName
                Using md5 = System.Security.Cryptography.MD5.Create()
                    Return BitConverter.ToString(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(id)), 0, 8).Replace("-", "")
                End Using
            End Get
        End Property

        ''' <summary>The system's (CUPS) printers.</summary>
        Public ReadOnly Property InstalledPrinters As List(Of String)
            Get
                Return System.Drawing.Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().ToList()
            End Get
        End Property
    End Module

    Public Class FileSysCommands
        Public Sub CopyFile(source As String, dest As String, Optional overwrite As Boolean = False)
            File.Copy(Xl.LocalPath(source), Xl.LocalPath(dest), overwrite)
        End Sub
        Public Function FileExists(file As String) As Boolean
            Return System.IO.File.Exists(Xl.LocalPath(file))
        End Function
        ''' <summary>Deletes for good (there is no recycle bin here).</summary>
        Public Sub DeleteFile(file As String, Optional ui As FileIO.UIOption = FileIO.UIOption.OnlyErrorDialogs, Optional recycle As FileIO.RecycleOption = FileIO.RecycleOption.DeletePermanently)
            System.IO.File.Delete(Xl.LocalPath(file))
        End Sub
        Public Sub WriteAllText(file As String, text As String, append As Boolean)
            If append Then System.IO.File.AppendAllText(Xl.LocalPath(file), text) Else System.IO.File.WriteAllText(Xl.LocalPath(file), text)
        End Sub
    End Class

    ''' <summary>Opens a file or address with the system's opener (xdg-open); Verb "Print" sends a file to lp.</summary>
    Public Class Process
        Public Property File As String
        Public Property Verb As String

        Public Sub Start()
            Dim target = If(File.Contains(":/") OrElse File.StartsWith("tencent:"), File, Path.GetFullPath(Xl.LocalPath(File)))
            Dim cmd = If(String.Equals(Verb, "Print", StringComparison.OrdinalIgnoreCase), "lp", "xdg-open")
            Try
                System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(cmd, """" & target & """") With {.UseShellExecute = False})
            Catch ex As Exception
                Console.WriteLine("Process: would hand " & target & " to " & cmd & ", which is not available here")
            End Try
        End Sub
    End Class

    Public NotInheritable Class Syscmd
        Public Shared ReadOnly Property Project As New ProjectCommands
    End Class

    Public Class ProjectCommands
        ''' <summary>Closes the project and, when the main window runs, ends the application (without a main window, as
        ''' under tests, a pending quit would cancel the next dialog); `force`: without asking (this stand-in never asks).</summary>
        Public Sub [Exit](Optional force As Boolean = False)
            Dim running = MainWindow.Window IsNot Nothing AndAlso MainWindow.Window.Visible
            Host.CloseProject()
            If running Then Application.Exit()
        End Sub

        ''' <summary>The vendor's update server is not here: says so.</summary>
        Public Sub Update()
            MessageBox.Show("更新服务器不在此处(厂商的更新服务器的替身),本程序未更新。", "更新", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

        ''' <summary>The host's template designer is not here: says where the templates are.</summary>
        Public Sub OpenExcelTemplate()
            MessageBox.Show("模板设计器不可用,请直接编辑 " & ProjectPath & "Attachments 下的 Excel 模板。", "模板", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class

    ''' <summary>The output window: the console here.</summary>
    Public NotInheritable Class Output
        Public Shared Sub Show(value As Object)
            Console.WriteLine(value)
        End Sub
    End Class

    Public NotInheritable Class SpecialFolder
        Public Shared ReadOnly Property MyDocuments As String
            Get
                Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            End Get
        End Property
    End Class
End Namespace
