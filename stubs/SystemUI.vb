' Stand-in for ArcObjects (ArcGIS Engine) ESRI.ArcGIS.SystemUI: a small working substitute
' with only the members the plug-in calls. It is not the engine.
Namespace ESRI.ArcGIS.SystemUI

    Public Interface ICommand
        ReadOnly Property Bitmap As Integer
        ReadOnly Property Caption As String
        ReadOnly Property Category As String
        ReadOnly Property Checked As Boolean
        ReadOnly Property Enabled As Boolean
        ReadOnly Property HelpContextID As Integer
        ReadOnly Property HelpFile As String
        ReadOnly Property Message As String
        ReadOnly Property Name As String
        ReadOnly Property Tooltip As String
        Sub OnClick()
        Sub OnCreate(hook As Object)
    End Interface

    ' Buttons: 1 left, 2 right, 4 middle. Shift: 1 shift, 2 control, 4 alt. X, Y in pixels.
    Public Interface ITool
        ReadOnly Property Cursor As Integer
        Function Deactivate() As Boolean
        Function OnContextMenu(x As Integer, y As Integer) As Boolean
        Sub OnDblClick()
        Sub OnKeyDown(keyCode As Integer, shift As Integer)
        Sub OnKeyUp(keyCode As Integer, shift As Integer)
        Sub OnMouseDown(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub OnMouseMove(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub OnMouseUp(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub Refresh(hdc As Integer)
    End Interface

    Public Interface IDataObjectHelper
        Function CanGetFiles() As Boolean
        Function CanGetNames() As Boolean
        Function GetFiles() As Object
        Function GetNames() As ESRI.ArcGIS.esriSystem.IEnumName
    End Interface

    ' Reads a Windows Forms drag payload: file paths (FileDrop) or catalogue names
    ' (an IEnumName stored under NamesFormat).
    Public Class DataObjectHelper
        Implements IDataObjectHelper

        Public Const NamesFormat As String = "ESRI Names"

        Private ReadOnly Data As System.Windows.Forms.IDataObject

        ''' <summary>
        ''' The payload comes in through the constructor; ArcObjects' DataObjectHelper takes it
        ''' through its InternalObject property, which this stub lacks.
        ''' </summary>
        Public Sub New(data As System.Windows.Forms.IDataObject)
            Me.Data = data
        End Sub

        Public Function CanGetFiles() As Boolean Implements IDataObjectHelper.CanGetFiles
            Return Data IsNot Nothing AndAlso Data.GetDataPresent(DataFormats.FileDrop)
        End Function

        Public Function CanGetNames() As Boolean Implements IDataObjectHelper.CanGetNames
            Return Data IsNot Nothing AndAlso Data.GetDataPresent(NamesFormat)
        End Function

        Public Function GetFiles() As Object Implements IDataObjectHelper.GetFiles
            Return Data.GetData(DataFormats.FileDrop)
        End Function

        Public Function GetNames() As ESRI.ArcGIS.esriSystem.IEnumName Implements IDataObjectHelper.GetNames
            Return TryCast(Data.GetData(NamesFormat), ESRI.ArcGIS.esriSystem.IEnumName)
        End Function
    End Class

End Namespace
