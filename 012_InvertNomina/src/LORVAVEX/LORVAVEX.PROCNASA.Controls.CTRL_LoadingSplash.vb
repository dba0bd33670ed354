Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraWaitForm

Namespace LORVAVEX.PROCNASA.Controls
    ''' <summary>
    ''' The wait window a screen shows over itself while a background query runs. Show and Hide may
    ''' be called from the worker's callback: they run on the screen's thread.
    ''' </summary>
    Public Class CTRL_LoadingSplash
        Public Enum eLoadingType
            [Default]
            DefaultLoad
        End Enum

        Private ReadOnly m_Parent As Form
        Private m_Manager As SplashScreenManager

        Public Sub New(ByVal Parent As Form, ByVal LoadingType As eLoadingType, ByVal Alignment As DevExpress.Utils.HorzAlignment)
            m_Parent = Parent
        End Sub

        Public Sub Show(ByVal Caption As String, ByVal Description As String)
            OnParent(Sub()
                         If m_Manager Is Nothing Then
                             m_Manager = New SplashScreenManager(m_Parent, GetType(WaitForm), False, False)
                             m_Manager.ShowWaitForm()
                         End If
                         m_Manager.SetWaitFormCaption(Caption)
                         m_Manager.SetWaitFormDescription(Description)
                     End Sub)
        End Sub

        Public Sub Hide()
            OnParent(Sub()
                         m_Manager?.CloseWaitForm()
                         m_Manager = Nothing
                     End Sub)
        End Sub

        Private Sub OnParent(ByVal Action As Action)
            If m_Parent.InvokeRequired Then m_Parent.Invoke(Action) Else Action()
        End Sub
    End Class
End Namespace
