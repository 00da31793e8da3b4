Imports System.Windows.Forms

Namespace BelvoRo.VB
''' <summary>
''' Progress target for a status-strip progress bar.
''' </summary>
Public Class ProgressBarMessage
    Implements CounterBehavior

    Private mProgressBar As ToolStripProgressBar

    ''' <param name="vMax">the bar's maximum until SetMax changes it</param>
    Public Sub New(ByVal vProgressBar As ToolStripProgressBar, ByVal vMax As Integer)
        mProgressBar = vProgressBar
        mProgressBar.Maximum = vMax
    End Sub

    Public Property Max() As Integer
        Get
            Return mProgressBar.Maximum
        End Get
        Set(ByVal value As Integer)
            mProgressBar.Maximum = value
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return mProgressBar.Value
        End Get
        Set(ByVal value As Integer)
            mProgressBar.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Moves the bar on by vMany, stopping at its maximum.
    ''' </summary>
    Public Sub CountUp(ByVal vMany As Integer) Implements CounterBehavior.CountUp
        mProgressBar.Value = Math.Min(mProgressBar.Value + vMany, mProgressBar.Maximum)
    End Sub

    Public Sub Clear() Implements CounterBehavior.Clear
        mProgressBar.Value = mProgressBar.Minimum
    End Sub
End Class
End Namespace
