Namespace Global.PrideTor

    ''' <summary>
    ''' A form that supplies the texts of its own controls by resource ID.
    ''' </summary>
    Friend Interface IControlResource
        ReadOnly Property Formular As Form
        Function GetResource(ByVal Tag As Integer) As String
    End Interface

    ''' <summary>
    ''' Labels a form's controls with the texts that the form supplies for their tags.
    ''' </summary>
    Friend Module ControlsTT

        ''' <summary>
        ''' Held in a control's Tag: the resource ID of the control's text.
        ''' </summary>
        Friend Class ControlDescription
            Friend ReadOnly Id As Integer

            Friend Sub New(ByVal id As Integer)
                Me.Id = id
            End Sub
        End Class

        ''' <summary>
        ''' Sets the Text of the form and of every control on it whose Tag is a
        ''' ControlDescription to res.GetResource of that ID. The one caller passes Nothing
        ''' as the second argument.
        ''' </summary>
        Friend Sub LabelControls(ByVal res As IControlResource, ByVal unused As Object)
            LabelControl(res, res.Formular)
        End Sub

        Private Sub LabelControl(ByVal res As IControlResource, ByVal ctl As Control)
            Dim desc As ControlDescription = TryCast(ctl.Tag, ControlDescription)
            If desc IsNot Nothing Then ctl.Text = res.GetResource(desc.Id)
            For Each child As Control In ctl.Controls
                LabelControl(res, child)
            Next
        End Sub

    End Module

    Friend NotInheritable Class Language

        ''' <summary>
        ''' Added to a resource ID: 0 for a German user interface, 10000 for any other.
        ''' </summary>
        Friend Shared ReadOnly Property Offset As Integer
            Get
                Return If(Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "de", 0, 10000)
            End Get
        End Property

    End Class

End Namespace
