' Stand-in for DevExpress.XtraSplashScreen and DevExpress.XtraWaitForm: SplashScreenManager shows
' a wait form (a small window with a caption and a description) while a long job runs, and
' closes it at the end.

Imports System.ComponentModel
Imports DevExpress.XtraWaitForm

Namespace DevExpress.XtraWaitForm
    Public Class WaitForm
        Inherits XtraEditors.XtraForm

        Private ReadOnly m_Label As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
        Private m_Caption As String = ""
        Private m_Description As String = ""

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            TopMost = True
            Size = New Size(320, 100)
            Controls.Add(m_Label)
        End Sub

        Public Overridable Sub SetCaption(caption As String)
            m_Caption = caption
            m_Label.Text = m_Caption & Environment.NewLine & m_Description
        End Sub

        Public Overridable Sub SetDescription(description As String)
            m_Description = description
            m_Label.Text = m_Caption & Environment.NewLine & m_Description
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraSplashScreen
    Public Class SplashScreenManager
        Inherits Component

        Private ReadOnly m_FormType As Type
        Private m_Form As Form

        ''' <summary>The manager whose wait form is open.</summary>
        Public Shared Property [Default] As SplashScreenManager

        ''' <summary>
        ''' This stub ignores parentForm and both fade flags and creates the wait form on the thread
        ''' that calls ShowWaitForm, whereas DevExpress shows it on a thread of its own.
        ''' </summary>
        Public Sub New(parentForm As Form, waitFormType As Type, useFadeIn As Boolean, useFadeOut As Boolean)
            m_FormType = waitFormType
        End Sub

        Public Shared Sub ShowForm(parentForm As Form, formType As Type, useFadeIn As Boolean, useFadeOut As Boolean, throwExceptionIfAlreadyOpened As Boolean)
            If [Default] IsNot Nothing Then
                If throwExceptionIfAlreadyOpened Then Throw New InvalidOperationException("The splash form is already open.")
                Return
            End If
            Call New SplashScreenManager(parentForm, formType, useFadeIn, useFadeOut).ShowWaitForm()
        End Sub

        Public Shared Sub CloseForm()
            [Default]?.CloseWaitForm()
        End Sub

        Public Sub ShowWaitForm()
            m_Form = DirectCast(Activator.CreateInstance(m_FormType), Form)
            m_Form.Show()
            m_Form.Refresh()
            [Default] = Me
        End Sub

        Public Sub CloseWaitForm()
            OnForm(Sub(f) f.Close())
            m_Form = Nothing
            If [Default] Is Me Then [Default] = Nothing
        End Sub

        Public Sub SetWaitFormCaption(caption As String)
            OnForm(Sub(f) TryCast(f, WaitForm)?.SetCaption(caption))
        End Sub

        Public Sub SetWaitFormDescription(description As String)
            OnForm(Sub(f) TryCast(f, WaitForm)?.SetDescription(description))
        End Sub

        ''' <summary>Runs the action on the wait form's own thread and repaints it.</summary>
        Private Sub OnForm(action As Action(Of Form))
            Dim f = m_Form
            If f Is Nothing OrElse f.IsDisposed Then Return
            Dim run As Action = Sub()
                                    action(f)
                                    If Not f.IsDisposed Then f.Refresh()
                                End Sub
            If f.InvokeRequired Then f.Invoke(run) Else run()
        End Sub
    End Class
End Namespace
