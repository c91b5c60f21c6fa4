' Exposes a manhole-sewer element's computed hydraulic results and excavation figures as Double
' properties, and lets the element be copied. Every property reads and writes straight through to
' a field of the sewer or exInfo members. A few properties rescale the value on the way in and
' out: by 12 or 27 always, or by 12 only for box sewers. The setters divide or multiply by the
' same factor the getters use, so a value set and then read comes back unchanged. Clone builds a
' new element that takes its container and appearance from this one and gets fresh identifiers.
Option Strict Off
Option Explicit On 
Imports System.ComponentModel
Imports System.Math
Imports QUALEZA.UDSMathStructures
Imports QUALEZA.UDSMathStructures.GSUtility
Imports QUALEZA.UtilityMathFunctions

Partial Public Class QUALEZASystem
    Inherits TELRORIA.FSASystem

    Partial Public Class ManholeSewer
        Inherits TELRORIA.LineElement
   

#Region "Property Functions"


        ''' <summary>
        ''' The ReadOnly(True) attribute from System.ComponentModel only makes a property grid show
        ''' this value as not editable. The setter can still be called from code, which lets results
        ''' be written back after a calculation.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_CritA() As Double
            Get
                ' The four Sewer_Crit properties each pass one member of sewer.critCond through
                ' unchanged.
                Return sewer.critCond.A
            End Get
            Set(ByVal Value As Double)
                sewer.critCond.A = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_CritD() As Double
            Get
                Return sewer.critCond.D
            End Get
            Set(ByVal Value As Double)
                sewer.critCond.D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_CritP() As Double
            Get
                Return sewer.critCond.P
            End Get
            Set(ByVal Value As Double)
                sewer.critCond.P = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_CritV() As Double
            Get
                Return sewer.critCond.V
            End Get
            Set(ByVal Value As Double)
                sewer.critCond.V = Value
            End Set
        End Property
        ''' <summary>
        ''' Sewer_ED and Sewer_EU map to the downstream and upstream EGL fields. Sewer_WD and
        ''' Sewer_WU further down do the same for HGL.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_ED() As Double
            Get
                Return sewer.EGL_D
            End Get
            Set(ByVal Value As Double)
                sewer.EGL_D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_EU() As Double
            Get
                Return sewer.EGL_U
            End Get
            Set(ByVal Value As Double)
                sewer.EGL_U = Value
            End Set
        End Property
        ''' <summary>
        ''' The Sewer_Press group maps onto sewer.pressCond in the same A, D, P, V pattern as the
        ''' critical, capacity and normal groups.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_PressA() As Double
            Get
                Return sewer.pressCond.A
            End Get
            Set(ByVal Value As Double)
                sewer.pressCond.A = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_PressD() As Double
            Get
                Return sewer.pressCond.D
            End Get
            Set(ByVal Value As Double)
                sewer.pressCond.D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_PressP() As Double
            Get
                Return sewer.pressCond.P
            End Get
            Set(ByVal Value As Double)
                sewer.pressCond.P = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_PressV() As Double
            Get
                Return sewer.pressCond.V
            End Get
            Set(ByVal Value As Double)
                sewer.pressCond.V = Value
            End Set
        End Property
        ''' <summary>
        ''' The Sewer_Cap properties pass through sewer.capacity with no scaling.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_CapA() As Double
            Get
                Return sewer.capacity.A
            End Get
            Set(ByVal Value As Double)
                sewer.capacity.A = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_CapD() As Double
            Get
                Return sewer.capacity.D
            End Get
            Set(ByVal Value As Double)
                sewer.capacity.D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_CapP() As Double
            Get
                Return sewer.capacity.P
            End Get
            Set(ByVal Value As Double)
                sewer.capacity.P = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_CapV() As Double
            Get
                Return sewer.capacity.V
            End Get
            Set(ByVal Value As Double)
                sewer.capacity.V = Value
            End Set
        End Property
        ''' <summary>
        ''' Sewer_Hb, Sewer_Hf, Sewer_Hm and Sewer_Luw are plain pass-throughs to single sewer
        ''' fields.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_Hb() As Double
            Get
                Return sewer.H_b
            End Get
            Set(ByVal Value As Double)
                sewer.H_b = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_Hf() As Double
            Get
                Return sewer.H_f
            End Get
            Set(ByVal Value As Double)
                sewer.H_f = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_Hm() As Double
            Get
                Return sewer.H_m
            End Get
            Set(ByVal Value As Double)
                sewer.H_m = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_Luw() As Double
            Get
                Return sewer.L_u
            End Get
            Set(ByVal Value As Double)
                sewer.L_u = Value
            End Set
        End Property
        ''' <summary>
        ''' normCond is the only one of these condition groups that has an Fr member exposed here,
        ''' as Sewer_NormFr.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_NormA() As Double
            Get
                Return sewer.normCond.A
            End Get
            Set(ByVal Value As Double)
                sewer.normCond.A = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_NormD() As Double
            Get
                Return sewer.normCond.D
            End Get
            Set(ByVal Value As Double)
                sewer.normCond.D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_NormFr() As Double
            Get
                Return sewer.normCond.Fr
            End Get
            Set(ByVal Value As Double)
                sewer.normCond.Fr = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_NormP() As Double
            Get
                Return sewer.normCond.P
            End Get
            Set(ByVal Value As Double)
                sewer.normCond.P = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_NormV() As Double
            Get
                Return sewer.normCond.V
            End Get
            Set(ByVal Value As Double)
                sewer.normCond.V = Value
            End Set
        End Property
        ''' <summary>
        ''' The value is scaled only for box sewers. If the stored height is 48, the getter returns
        ''' 4 for a BOX sewer and 48 for any other type.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_UsedH() As Double
            Get
                ' Sewer_Type is checked on every access, not when the value was stored. Changing
                ' the type after setting a height changes what this getter returns for the same
                ' stored number.
                If Me.Sewer_Type = SewerType.BOX Then
                    Return sewer.usedDims.H / 12.0#
                Else
                    Return sewer.usedDims.H
                End If

            End Get
            Set(ByVal Value As Double)
                ' Setting mirrors the getter: a value of 4 on a BOX sewer stores 48, so reading it
                ' back returns 4 again.
                If Me.Sewer_Type = SewerType.BOX Then
                    sewer.usedDims.H = Value * 12.0#
                Else
                    sewer.usedDims.H = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Width follows exactly the same BOX-only scaling as Sewer_UsedH. Any change to one
        ''' scaling rule has to be made in the other as well.
        ''' </summary>
        <[ReadOnly](True)> Property Sewer_UsedW() As Double
            Get
                If Me.Sewer_Type = SewerType.BOX Then
                    Return sewer.usedDims.W / 12.0#
                Else
                    Return sewer.usedDims.W
                End If

            End Get
            Set(ByVal Value As Double)

                If Me.Sewer_Type = SewerType.BOX Then
                    sewer.usedDims.W = Value * 12.0#
                Else
                    sewer.usedDims.W = Value
                End If

            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_WD() As Double
            Get
                Return sewer.HGL_D
            End Get
            Set(ByVal Value As Double)
                sewer.HGL_D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property Sewer_WU() As Double
            Get
                Return sewer.HGL_U
            End Get
            Set(ByVal Value As Double)
                sewer.HGL_U = Value
            End Set
        End Property
        ''' <summary>
        ''' The ExInfo properties expose exInfo fields. The _D and _U pairs are downstream and
        ''' upstream values and pass through unscaled; only t, bed and Vex are scaled.
        ''' </summary>
        <[ReadOnly](True)> Property ExInfo_Wd() As Double
            Get
                Return exInfo.Wt_D
            End Get
            Set(ByVal Value As Double)
                exInfo.Wt_D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property ExInfo_Hd() As Double
            Get
                Return exInfo.He_D
            End Get
            Set(ByVal Value As Double)
                exInfo.He_D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property ExInfo_Hcd() As Double
            Get
                Return exInfo.Hc_D
            End Get
            Set(ByVal Value As Double)
                exInfo.Hc_D = Value
            End Set
        End Property
        <[ReadOnly](True)> Property ExInfo_Wu() As Double
            Get
                Return exInfo.Wt_U
            End Get
            Set(ByVal Value As Double)
                exInfo.Wt_U = Value
            End Set
        End Property
        <[ReadOnly](True)> Property ExInfo_Hu() As Double
            Get
                Return exInfo.He_U
            End Get
            Set(ByVal Value As Double)
                exInfo.He_U = Value
            End Set
        End Property
        <[ReadOnly](True)> Property ExInfo_Hcu() As Double
            Get
                Return exInfo.Hc_U
            End Get
            Set(ByVal Value As Double)
                exInfo.Hc_U = Value
            End Set
        End Property
        ''' <summary>
        ''' This getter multiplies and the setter divides. A stored t of 0.5 reads as 6, and setting
        ''' 6 stores 0.5.
        ''' </summary>
        <[ReadOnly](True)> Property ExInfo_t() As Double
            Get
                Return exInfo.t * 12.0#
            End Get
            Set(ByVal Value As Double)
                exInfo.t = Value / 12.0#
            End Set
        End Property
        <[ReadOnly](True)> Property ExInfo_Wb() As Double
            Get
                Return exInfo.Wb
            End Get
            Set(ByVal Value As Double)
                exInfo.Wb = Value
            End Set
        End Property
        ''' <summary>
        ''' bed uses the same factor and direction as ExInfo_t: a stored value of 0.25 reads as 3.
        ''' </summary>
        <[ReadOnly](True)> Property ExInfo_bed() As Double
            Get
                Return exInfo.bed * 12.0#
            End Get
            Set(ByVal Value As Double)
                exInfo.bed = Value / 12.0#
            End Set
        End Property
        ''' <summary>
        ''' Here the stored value is divided on read and multiplied on write, the opposite of t and
        ''' bed. A stored V_ex of 54 reads as 2, and setting 2 stores 54.
        ''' </summary>
        <[ReadOnly](True)> Property ExInfo_Vex() As Double
            Get
                Return exInfo.V_ex / 27.0#
            End Get
            Set(ByVal Value As Double)
                exInfo.V_ex = Value * 27.0#
            End Set
        End Property

        ''' <summary>
        ''' A non-empty Name is used as the display text. With an empty name, the text is built from
        ''' FriendlyName, giving "Unknown " followed by that name.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Name.Length > 0 Then
                Return Name
            Else
                Return "Unknown " + FriendlyName
            End If
        End Function

        ''' <summary>
        ''' Clone returns a new ManholeSewer that keeps this element's container, colors, connect
        ''' points, notes, flags and calculation components. It gets its own key, its own manhole
        ''' and sewer numbers, no parent and no children.
        ''' </summary>
        Public Overrides Function Clone() As TELRORIA.FSAGUIElement

            Dim as_copy As ManholeSewer
            Dim keepUs As Collection 'items that should stay

            ' The copy is created first so that CloneInitialize, the key and the ID lookups below
            ' all act on the new object rather than on this one.
            as_copy = New ManholeSewer

            keepUs = New Collection

            'Call the clone Initializer so that objects are not shared inappropriately
            as_copy.CloneInitialize()

            ' A new key from the shared container's element collection keeps the copy from
            ' colliding with this element. Container must already be set on the source, or this
            ' line fails.
            as_copy.Key = Container.Elements.GenerateKey()

            as_copy.Container = Container

            as_copy.Color = Color
            as_copy.SelectedColor = SelectedColor

            as_copy.ParentConnectPoint = ParentConnectPoint
            as_copy.ChildConnectPoint = ChildConnectPoint

            ' find_available_ID is called on the copy, once per element type, so the copy is
            ' numbered as a new manhole and a new sewer instead of reusing this element's numbers.
            as_copy.ManholeNumber = as_copy.find_available_ID(QUALEZASystem.ElementTypes.Manhole)
            as_copy.SewerNumber = as_copy.find_available_ID(QUALEZASystem.ElementTypes.Sewer)


            'FROM MANHOLESEWER CLASS
            as_copy.m_notes = m_notes
            ' Non-graphical state is assigned field by field. Anything added to ManholeSewer later
            ' has to be added here too, or a cloned element will not carry it.
            as_copy.busy = busy
            as_copy.m_print = m_print
            as_copy.m_save = m_save
            as_copy.currElevMethod = currElevMethod

            'math components
            as_copy.basin = basin
            ' basin, sewer and manhole hold the hydraulic data that the result properties above
            ' read and write, so the copy starts with the same results as the source.
            as_copy.sewer = sewer
            as_copy.manhole = manhole

            'END MANHOLESEWER

            'graphical components don't need to be deep copied

            As_copy.Parent = Nothing


            'collect loose child elements
            Dim e As TELRORIA.FSAGUIElement
            ' Child keys are gathered into keepUs first, because removing items from Children
            ' while a For Each is running over it would break the enumeration.
            For Each e In as_copy.Children.Values
                keepUs.Add(e.Key)
            Next

            Dim itemKey As String

            'TRASH SOMETHING AFTER LOOP THAT ENUMERATES OVER COLLECTION
            'get rid of stuff
            For Each itemKey In keepUs
                ' Each gathered key is removed in a second pass, which leaves the copy with an
                ' empty child collection.
                as_copy.Children.Remove(itemKey)
            Next


            ' The copy is returned as the base FSAGUIElement type required by the override.
            ' Callers that need ManholeSewer members must cast it back.
            Return as_copy

        End Function

        ''' <summary>
        ''' Gives a copy made by Clone its own empty children collection, so no collection object is
        ''' shared with another element.
        ''' </summary>
        Private Sub CloneInitialize()
            m_Children = New TELRORIA.FSAGUIElementCollection(Nothing)
        End Sub


#End Region

    End Class

End Class
