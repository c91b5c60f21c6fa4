' Moves manhole-sewer pairs in and out of storage and defines part of the Profile class.
' ManholeToBSD and SewerToBSD append fixed-width binary records to a caller's BinaryWriter, and
' return False instead of throwing when something fails. ElementToXml writes one XML element per
' pair, with GENERAL, CONNECTIONS, MANHOLE and SEWER children and an optional RESULTS child, and
' ElementFromXml reads that back into a new, unlinked ManholeSewer. Links are restored in a second
' pass: Connect_From_XML resolves the stored parent and child keys through the container, so all
' elements must be loaded and registered there before it runs. The Profile part holds a name,
' physical extents and height bounds, and reports validity from two checks.
#Region "Imports"

Imports System
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Xml
Imports TELRORIA
Imports Serial_Collections.FsaStringExtension

#End Region 'Imports 

Partial Public Class QUALEZASystem
    Inherits FSASystem

    Partial Public Class ManholeSewer
        Inherits LineElement

#Region "Enums"

        ''' <summary>
        ''' The values are set explicitly rather than left to default numbering, so any integer
        ''' already stored for a method keeps its meaning if the members are reordered.
        ''' </summary>
        Public Enum ElevMethod
            '*!THIS IS THE SAME AS FROM UDProf!*
            TwoElev = 1
            UPSPointSlope = 2
            DNSPointSlope = 4
        End Enum

        ''' <summary>
        ''' Only these two datums survive an XML round trip: ElementToXml writes USE_INVERT as TRUE
        ''' for Invert and FALSE for any other value, and ElementFromXml maps that back to Invert or
        ''' Crown.
        ''' </summary>
        Public Enum ElevDatum
            Crown = 0
            Invert = 1
        End Enum

#End Region 'Enums 

#Region "BSD Conversion"

        ''' <summary>
        ''' Writes one fixed-width manhole record: an Int16 manhole number, a Single ground
        ''' elevation, an Int16 sewer number, an Int16 child count, four Int16 child sewer numbers
        ''' and nine Singles. That is 2+4+2+2+8+36 = 54 bytes. Returns True on success; any
        ''' exception is swallowed and reported as False.
        ''' </summary>
        Public Function ManholeToBSD(ByRef save_file_writer As BinaryWriter) As Boolean

            Try

                Dim int_temp As Int16
                Dim int_array As Int16()
                Dim int_counter As Int16

                'save manhole
                int_temp = Me.my_ManholeNumber
                ' The manhole number goes out as 16 bits. A value outside the Int16 range fails
                ' the conversion, and the method returns False before anything is written.
                save_file_writer.Write(int_temp)

                'write elevation
                save_file_writer.Write(CSng(Me.manhole.Z_e))

                'save sewer
                int_temp = Me.SewerNumber
                ' The sewer number is written here and also decides, further down, whether real
                ' flow and basin values or zeros follow.
                save_file_writer.Write(int_temp)

                'get all children, save them to code of array
                int_counter = 0
                Dim temp_element As FSAGUIElement

                'initialize chilrend array
                int_array = New Int16(3) {}
                ' There are four fixed slots for child sewer numbers, and slots with no child
                ' remain zero. For example, one child with sewer 7 writes 7, 0, 0, 0. A fifth
                ' child indexes past slot 3 and throws, so the method returns False with part of
                ' the record already in the stream.
                int_array.Initialize()

                ' Slot order follows the enumeration order of Children. Each child must be a
                ' ManholeSewer, or the cast throws and the method returns False.
                For Each temp_element In Me.Children.Values
                    int_array(int_counter) = CType(temp_element, ManholeSewer).SewerNumber
                    int_counter = CType(int_counter + 1, Int16)
                Next

                'add the number of children(min should be 1, as it is a link with the sewer)
                save_file_writer.Write(int_counter)

                ' All four slots are written whatever the child count, so the record width does
                ' not depend on how many children exist.
                save_file_writer.Write(int_array(0))
                save_file_writer.Write(int_array(1))
                save_file_writer.Write(int_array(2))
                save_file_writer.Write(int_array(3))

                'error check we can have manhole with no sewer
                If Me.SewerNumber = 0 Then
                    ' Exactly nine zero Singles are written here, matching the nine flow and basin
                    ' values of the other branch. A manhole with no sewer therefore still produces
                    ' a 54-byte record.
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))
                    save_file_writer.Write(CSng(0.0))

                Else

                    'save given flow
                    save_file_writer.Write(CSng(Me.sewer.givenFlow.Q_total))

                    'save given local flow
                    save_file_writer.Write(CSng(Me.sewer.givenFlow.Q_local))


                    'Save Basin Data
                    save_file_writer.Write(CSng(Me.basin.A))
                    save_file_writer.Write(CSng(Me.basin.C))
                    save_file_writer.Write(CSng(Me.basin.C_5))
                    save_file_writer.Write(CSng(Me.basin.L_o))
                    save_file_writer.Write(CSng(Me.Basin_So))
                    save_file_writer.Write(CSng(Me.basin.L_f))
                    save_file_writer.Write(CSng(Me.basin.V_f))

                End If

            Catch ex As Exception
                ' The caller cannot tell from False how many bytes reached the writer before the
                ' failure.
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Writes one sewer record of 36 bytes: an Int16 sewer number, six Singles (length, slope,
        ''' upstream elevation, Manning n, bend and lateral coefficients), an Int16 shape code, and
        ''' rise and span as Singles. When the sewer number is 0, nothing is written and the result
        ''' is still True.
        ''' </summary>
        Public Function SewerToBSD(ByRef save_file_writer As BinaryWriter) As Boolean

            Try

                If Me.my_SewerNumber <> 0 Then

                    'Write Basic Sewer Data

                    'regular values
                    Dim val_s As Int16
                    Dim val_ss As Single
                    Dim val_shape As Int16

                    val_s = Me.my_SewerNumber
                    ' Slope is narrowed from the property to Single, so precision beyond Single is
                    ' lost in the record.
                    val_ss = CSng(Me.Sewer_Ss)

                    'save basic stuff
                    save_file_writer.Write(val_s)
                    save_file_writer.Write(CSng(Me.sewer.L_s))
                    save_file_writer.Write(val_ss)
                    save_file_writer.Write(CSng(Me.Sewer_Zu))
                    save_file_writer.Write(CSng(Me.sewer.n))
                    save_file_writer.Write(CSng(Me.sewer.K_b))
                    save_file_writer.Write(CSng(Me.sewer.K_m))
                    ' Shape code mapping: ELLIPSE is 3, BOX is 2, and every other type, circular
                    ' included, is 1.
                    If Me.sewer.crossSection = UDSMathStructures.SewerType.ELLIPSE Then
                        val_shape = 3
                    ElseIf Me.sewer.crossSection = UDSMathStructures.SewerType.BOX Then
                        val_shape = 2
                    Else
                        '(this could be set to 0, as in HGL, for an open channel, 
                        'but that breaks the PF file, which does not like section 0.
                        val_shape = 1
                    End If
                    save_file_writer.Write(val_shape)
                    save_file_writer.Write(CSng(Me.Sewer_Rise))
                    save_file_writer.Write(CSng(Me.Sewer_Span))

                End If

            Catch ex As Exception
                ' Failures here are swallowed the same way as in ManholeToBSD.
                Return False
            End Try

            Return True

        End Function

#End Region 'BSD Conversion 

#Region "Save & load"

        ''' <summary>
        ''' Builds one XML element per pair and appends it to my_parent, inside the document that
        ''' owns my_parent. Being Shared and Shadows, the call binds to the type named at the call
        ''' site, not to the element's runtime type.
        ''' </summary>
        Public Shared Shadows Sub ElementToXml(ByRef current_element As ManholeSewer, ByVal my_parent As XmlElement)

            Dim SewerTypeString As String
            Dim numChildren As Integer
            Dim myMainElement As System.Xml.XmlElement
            Dim myElement As System.Xml.XmlElement

            'create a main node to store this information
            myMainElement = my_parent.OwnerDocument.CreateElement("ELEMENT_" & current_element.ManholeNumber.ToString)
            numChildren = 0
            ' ElementFromXml compares the first five characters of this VERSION value before it
            ' loads the RESULTS block.
            myMainElement.SetAttribute("VERSION", "2.1.1.4")
            myMainElement.SetAttribute("KEY", current_element.Key)

            'General manhole sewer type info
            myElement = my_parent.OwnerDocument.CreateElement("GENERAL")
            ' The default name is assigned back to the element itself, so saving changes an
            ' unnamed element. For example, manhole 12 becomes "Manhole Sewer Pair 12".
            If current_element.Name = "" Then current_element.Name = "Manhole Sewer Pair " & current_element.ManholeNumber
            myElement.SetAttribute("NAME", current_element.Name)
            myElement.SetAttribute("MANHOLE", current_element.ManholeNumber.ToString)
            myElement.SetAttribute("SEWER", current_element.SewerNumber.ToString)

            'add extended data
            If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveEDSP) Then myElement.SetAttribute("NOTES", current_element.Notes)
            If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveEDSP) Then myElement.SetAttribute("PRINT", current_element.Print.ToString)
            ' Color is stored as its signed ARGB integer; opaque red, for instance, is written as
            ' -65536 and read back through Color.FromArgb.
            If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveEDSP) Then myElement.SetAttribute("COLOR", current_element.Color.ToArgb.ToString)
            If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveEDSP) Then myElement.SetAttribute("LINEWEIGHT", current_element.LineWeight.ToString)

            myMainElement.AppendChild(myElement)


            'connections for this element

            myElement = my_parent.OwnerDocument.CreateElement("CONNECTIONS")

            ' Connect points are written with ToString and read back with Single.Parse. Both use
            ' the current culture, so the decimal separator must match between save and load.
            myElement.SetAttribute("CHILD_X", current_element.ChildConnectPoint.X.ToString)
            myElement.SetAttribute("CHILD_Y", current_element.ChildConnectPoint.Y.ToString)
            myElement.SetAttribute("PARENT_X", current_element.ParentConnectPoint.X.ToString)
            myElement.SetAttribute("PARENT_Y", current_element.ParentConnectPoint.Y.ToString)

            ' A root element writes an empty PARENT. Connect_From_XML still looks that empty key
            ' up in the container.
            If Not current_element.Parent Is Nothing Then
                myElement.SetAttribute("PARENT", current_element.Parent.Key)
            Else
                myElement.SetAttribute("PARENT", "")
            End If

            Dim temp_element As FSAGUIElement
            ' Children are numbered from 1 in enumeration order. For example, two children give
            ' CHILD_1, CHILD_2 and NUM_CHILDREN="2", and Connect_From_XML loops over exactly that
            ' range.
            For Each temp_element In current_element.Children.Values
                numChildren += 1
                myElement.SetAttribute("CHILD_" & numChildren.ToString, CType(temp_element, ManholeSewer).Key)
            Next

            myElement.SetAttribute("NUM_CHILDREN", numChildren.ToString)
            myMainElement.AppendChild(myElement)

            'info for manholes
            myElement = my_parent.OwnerDocument.CreateElement("MANHOLE")

            ' SetAttribute takes strings, so these numeric properties are converted implicitly.
            ' ElementFromXml assigns the strings straight back to the same properties.
            myElement.SetAttribute("DESIGN_FLOW", current_element.Sewer_Qtotal)
            myElement.SetAttribute("DRAINAGE_AREA", current_element.Basin_A)
            myElement.SetAttribute("FIVEYR_COEFF", current_element.Basin_C5)
            myElement.SetAttribute("GROUND_ELEV", current_element.Manhole_Zu)
            ' The misspelled "GUTTER_LENGTGH" is also what ElementFromXml reads. Renaming it on
            ' only one side drops the gutter length from files on reload.
            myElement.SetAttribute("GUTTER_LENGTGH", current_element.Basin_Lf)
            myElement.SetAttribute("GUTTER_VEL", current_element.Basin_Vf)
            myElement.SetAttribute("LOCAL_FLOW", current_element.Sewer_Qlocal)
            myElement.SetAttribute("OVERLAND_LEN", current_element.Basin_Lo)
            myElement.SetAttribute("OVERLAND_SLOPE", current_element.Basin_So)
            myElement.SetAttribute("RUNOFF_COEFF", current_element.Basin_C)

            myMainElement.AppendChild(myElement)

            'info for sewers
            myElement = my_parent.OwnerDocument.CreateElement("SEWER")

            myElement.SetAttribute("LENGTH", current_element.Sewer_Ls)
            myElement.SetAttribute("SLOPE", current_element.Sewer_Ss)
            myElement.SetAttribute("UPSTREAM_ELEV", current_element.Sewer_Zu)

            ' The loader upper-cases this string and maps anything other than ELLIPSE or BOX to
            ' CIRCULAR, so any third type is reloaded as circular.
            If current_element.Sewer_Type = UDSMathStructures.SewerType.ELLIPSE Then
                SewerTypeString = "ELLIPSE"
            ElseIf current_element.Sewer_Type = UDSMathStructures.SewerType.BOX Then
                SewerTypeString = "BOX"
            Else
                SewerTypeString = "CIRCULAR"
            End If

            myElement.SetAttribute("CROSS_SECTION", SewerTypeString)
            myElement.SetAttribute("DIM1", current_element.Sewer_Rise)
            myElement.SetAttribute("DIM2", current_element.Sewer_Span)
            If current_element.Sewer_ElevType = ElevDatum.Invert Then
                myElement.SetAttribute("USE_INVERT", "TRUE")
            Else
                myElement.SetAttribute("USE_INVERT", "FALSE")
            End If
            ' Here BEND_LOSS and LAT_LOSS hold the Kb and Km coefficients. The same attribute
            ' names under SEWER_SUPP hold the computed Hb and Hm losses, and the parent element
            ' keeps the two apart.
            myElement.SetAttribute("BEND_LOSS", current_element.Sewer_Kb)
            myElement.SetAttribute("LAT_LOSS", current_element.Sewer_Km)
            myElement.SetAttribute("MANNINGS_N", current_element.Sewer_N)

            myMainElement.AppendChild(myElement)

            ' Computed results are nested inside this pair's element after SEWER, and only when
            ' SaveFMOD is set.
            If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.SaveFMOD) Then SaveXMLResults(current_element, myMainElement)

            ' The main element is attached only after it is fully built, so my_parent receives a
            ' complete element.
            my_parent.AppendChild(myMainElement)

        End Sub

        ''' <summary>
        ''' Writes a RESULTS element with SEWER_SUPP, MANHOLE_SUPP and EXCAVATION children.
        ''' LoadXMLResults finds them by name, so their order is free. Each attribute written here
        ''' is required on load, because Single.Parse throws on the empty string GetAttribute
        ''' returns for a missing name.
        ''' </summary>
        Public Shared Sub SaveXMLResults(ByRef currentElement As ManholeSewer, ByVal parentXml As XmlElement)


            Dim MyResultsXML As System.Xml.XmlElement
            Dim myElement As System.Xml.XmlElement


            'info for sewers
            MyResultsXML = parentXml.OwnerDocument.CreateElement("RESULTS")
            myElement = parentXml.OwnerDocument.CreateElement("SEWER_SUPP")

            ' Values are written in current-culture text and parsed with Single.Parse under the
            ' current culture on load.
            myElement.SetAttribute("CALC_QLOCAL", currentElement.Sewer_Calc_Qlocal.ToString)
            myElement.SetAttribute("CALC_QTOTAL", currentElement.Sewer_Calc_Qtotal.ToString)
            myElement.SetAttribute("CALC_RISE", currentElement.Sewer_CalcH.ToString)
            myElement.SetAttribute("CALC_SPAN", currentElement.Sewer_CalcW.ToString)
            myElement.SetAttribute("USED_RISE", currentElement.Sewer_UsedH.ToString)
            myElement.SetAttribute("USED_SPAN", currentElement.Sewer_UsedW.ToString)
            myElement.SetAttribute("CAPACITY_V", currentElement.Sewer_CapV.ToString)
            myElement.SetAttribute("CAPACITY_A", currentElement.Sewer_CapA.ToString)
            myElement.SetAttribute("CAPACITY_P", currentElement.Sewer_CapP.ToString)
            myElement.SetAttribute("CAPACITY_D", currentElement.Sewer_CapD.ToString)
            myElement.SetAttribute("PRESS_V", currentElement.Sewer_PressV.ToString)
            myElement.SetAttribute("PRESS_A", currentElement.Sewer_PressA.ToString)
            myElement.SetAttribute("PRESS_P", currentElement.Sewer_PressP.ToString)
            myElement.SetAttribute("PRESS_D", currentElement.Sewer_PressD.ToString)
            myElement.SetAttribute("NORM_V", currentElement.Sewer_NormV.ToString)
            myElement.SetAttribute("NORM_A", currentElement.Sewer_NormA.ToString)
            myElement.SetAttribute("NORM_P", currentElement.Sewer_NormP.ToString)
            myElement.SetAttribute("NORM_D", currentElement.Sewer_NormD.ToString)
            myElement.SetAttribute("NORM_FR", currentElement.Sewer_NormFr.ToString)
            myElement.SetAttribute("CRIT_V", currentElement.Sewer_CritV.ToString)
            myElement.SetAttribute("CRIT_A", currentElement.Sewer_CritA.ToString)
            myElement.SetAttribute("CRIT_P", currentElement.Sewer_CritP.ToString)
            myElement.SetAttribute("CRIT_D", currentElement.Sewer_CritD.ToString)
            myElement.SetAttribute("BEND_LOSS", currentElement.Sewer_Hb.ToString)
            myElement.SetAttribute("LAT_LOSS", currentElement.Sewer_Hm.ToString)
            myElement.SetAttribute("FRIC_LOSS", currentElement.Sewer_Hf.ToString)
            myElement.SetAttribute("LUW", currentElement.Sewer_Luw.ToString)
            myElement.SetAttribute("HGL_D", currentElement.Sewer_WD.ToString)
            myElement.SetAttribute("EGL_D", currentElement.Sewer_ED.ToString)
            myElement.SetAttribute("HGL_U", currentElement.Sewer_WU.ToString)
            myElement.SetAttribute("EGL_U", currentElement.Sewer_EU.ToString)

            MyResultsXML.AppendChild(myElement)

            ' Holds the basin and manhole timing and intensity results.
            myElement = parentXml.OwnerDocument.CreateElement("MANHOLE_SUPP")

            myElement.SetAttribute("INITIAL_TIME", currentElement.Basin_To.ToString)
            myElement.SetAttribute("TRAVEL_TIME", currentElement.Basin_Tf.ToString)
            myElement.SetAttribute("BASIN_TC", currentElement.Basin_Tc.ToString)
            myElement.SetAttribute("BASIN_I", currentElement.Basin_I.ToString)
            myElement.SetAttribute("MANHOLE_TC", currentElement.Manhole_Tc.ToString)
            myElement.SetAttribute("MANHOLE_I", currentElement.Manhole_I.ToString)

            MyResultsXML.AppendChild(myElement)

            ' Holds the trench and excavation results, at the downstream (D) and upstream (U) ends
            ' where a pair exists.
            myElement = parentXml.OwnerDocument.CreateElement("EXCAVATION")

            myElement.SetAttribute("TOPWIDTH_D", currentElement.ExInfo_Wd.ToString)
            myElement.SetAttribute("DEPTH_D", currentElement.ExInfo_Hd.ToString)
            myElement.SetAttribute("COVER_D", currentElement.ExInfo_Hcd.ToString)
            myElement.SetAttribute("TOPWIDTH_U", currentElement.ExInfo_Wu.ToString)
            myElement.SetAttribute("DEPTH_U", currentElement.ExInfo_Hu.ToString)
            myElement.SetAttribute("COVER_U", currentElement.ExInfo_Hcu.ToString)
            myElement.SetAttribute("THICKNESS", currentElement.ExInfo_t.ToString)
            myElement.SetAttribute("BED", currentElement.ExInfo_bed.ToString)
            myElement.SetAttribute("BOTTOMWIDTH", currentElement.ExInfo_Wb.ToString)
            myElement.SetAttribute("VOLUME", currentElement.ExInfo_Vex.ToString)

            MyResultsXML.AppendChild(myElement)

            parentXml.AppendChild(MyResultsXML)

        End Sub

        ''' <summary>
        ''' Creates a new ManholeSewer from one saved element and restores its values and connect
        ''' points, but not its parent or children. Those stay empty until Connect_From_XML runs
        ''' after every element has been added to the container.
        ''' </summary>
        Public Shared Shadows Function ElementFromXml(ByVal my_xml_element As XmlElement) As FSAGUIElement

            Dim new_element As New ManholeSewer
            Dim myElement As XmlElement
            new_element.Key = my_xml_element.GetAttribute("KEY")

            Dim sewerProfileColor As Color
            Dim myColorCode As String

            ' The loop variable is typed XmlElement, so every child node must be an element.
            ' Section names other than the five tested are ignored.
            For Each myElement In my_xml_element.ChildNodes

                'manhole name, and color and note name.
                If myElement.Name = "GENERAL" Then

                    new_element.Name = myElement.GetAttribute("NAME")
                    ' Manhole and sewer numbers are converted to Int16. Non-numeric or
                    ' out-of-range text throws, and nothing here catches it.
                    new_element.ManholeNumber = CType(myElement.GetAttribute("MANHOLE"), Int16)
                    new_element.SewerNumber = CType(myElement.GetAttribute("SEWER"), Int16)

                    'extended properties
                    If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadEDSP) Then If myElement.HasAttribute("PRINT") Then new_element.Print = Boolean.Parse(myElement.GetAttribute("PRINT"))
                    ' Unlike the other extended fields, NOTES is read even when absent, which sets
                    ' Notes to an empty string.
                    If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadEDSP) Then new_element.Notes = myElement.GetAttribute("NOTES")
                    ' The color text is held in myColorCode but parsed only if COLOR exists.
                    ' LINEWEIGHT reuses the same variable afterwards, so these lines must keep
                    ' this order.
                    If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadEDSP) Then myColorCode = myElement.GetAttribute("COLOR")
                    If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadEDSP) Then If myElement.HasAttribute("COLOR") Then sewerProfileColor = System.Drawing.Color.FromArgb(Int32.Parse(myColorCode))
                    If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadEDSP) Then If myElement.HasAttribute("COLOR") Then new_element.Color = sewerProfileColor
                    If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadEDSP) Then If myElement.HasAttribute("LINEWEIGHT") Then myColorCode = myElement.GetAttribute("LINEWEIGHT")
                    If QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadEDSP) Then If myElement.HasAttribute("LINEWEIGHT") Then new_element.LineWeight = CInt(myColorCode)

                ElseIf myElement.Name = "CONNECTIONS" Then

                    ' Only the drawing connect points are restored from CONNECTIONS here. The
                    ' PARENT and CHILD_n keys are left for Connect_From_XML.
                    new_element.ChildConnectPoint = New PointF(Single.Parse(myElement.GetAttribute("CHILD_X")), Single.Parse(myElement.GetAttribute("CHILD_Y")))
                    new_element.ParentConnectPoint = New PointF(Single.Parse(myElement.GetAttribute("PARENT_X")), Single.Parse(myElement.GetAttribute("PARENT_Y")))

                ElseIf myElement.Name = "MANHOLE" Then

                    ' Attribute strings are assigned to numeric properties and converted
                    ' implicitly. A missing attribute arrives as an empty string.
                    new_element.Sewer_Qtotal = myElement.GetAttribute("DESIGN_FLOW")
                    new_element.Basin_A = myElement.GetAttribute("DRAINAGE_AREA")
                    new_element.Basin_C5 = myElement.GetAttribute("FIVEYR_COEFF")
                    new_element.Manhole_Zu = myElement.GetAttribute("GROUND_ELEV")
                    new_element.Basin_Lf = myElement.GetAttribute("GUTTER_LENGTGH")
                    new_element.Basin_Vf = myElement.GetAttribute("GUTTER_VEL")
                    new_element.Sewer_Qlocal = myElement.GetAttribute("LOCAL_FLOW")
                    new_element.Basin_Lo = myElement.GetAttribute("OVERLAND_LEN")
                    new_element.Basin_So = myElement.GetAttribute("OVERLAND_SLOPE")
                    new_element.Basin_C = myElement.GetAttribute("RUNOFF_COEFF")

                ElseIf myElement.Name = "SEWER" Then

                    new_element.Sewer_Ls = myElement.GetAttribute("LENGTH")
                    new_element.Sewer_Ss = myElement.GetAttribute("SLOPE")


                    ' USE_INVERT is required: an absent or non-boolean value makes Boolean.Parse
                    ' throw out of this function.
                    If Boolean.Parse(myElement.GetAttribute("USE_INVERT")) Then
                        new_element.Sewer_ElevType = ElevDatum.Invert
                    Else
                        new_element.Sewer_ElevType = ElevDatum.Crown
                    End If

                    Dim myShape As String
                    myShape = myElement.GetAttribute("CROSS_SECTION")

                    ' The shape match ignores case, and unrecognised or missing shapes become
                    ' CIRCULAR.
                    If myShape.ToUpper = "ELLIPSE" Then
                        new_element.Sewer_Type = UDSMathStructures.SewerType.ELLIPSE
                    ElseIf myShape.ToUpper = "BOX" Then
                        new_element.Sewer_Type = UDSMathStructures.SewerType.BOX
                    Else
                        new_element.Sewer_Type = UDSMathStructures.SewerType.CIRCULAR
                    End If

                    new_element.Sewer_Rise = myElement.GetAttribute("DIM1")
                    new_element.Sewer_Span = myElement.GetAttribute("DIM2")
                    new_element.Sewer_Zu = myElement.GetAttribute("UPSTREAM_ELEV")
                    new_element.Sewer_Kb = myElement.GetAttribute("BEND_LOSS")
                    new_element.Sewer_Km = myElement.GetAttribute("LAT_LOSS")
                    new_element.Sewer_N = myElement.GetAttribute("MANNINGS_N")

                ElseIf (myElement.Name = "RESULTS") _
                And (QUALEZA_Constants.ManageSaveOpts(QUALEZA_Constants.blk_option_index.LoadFMOD)) Then

                    If String.Compare(my_xml_element.GetAttribute("VERSION"), 0, "2.1.1.4", 0, 5) = 0 Then

                        LoadXMLResults(new_element, myElement)

                    End If

                End If

            Next

            Return new_element

        End Function

        ''' <summary>
        ''' Fills the computed-result properties from a RESULTS element, matching children by name.
        ''' A child that is missing leaves its properties unchanged. Any missing or non-numeric
        ''' attribute in a present child throws, and properties set before it keep their new values.
        ''' </summary>
        Public Shared Sub LoadXMLResults(ByRef currentElement As ManholeSewer, ByVal parentXml As XmlElement)

            Dim myElement As XmlElement

            For Each myElement In parentXml.ChildNodes

                If myElement.Name = "SEWER_SUPP" Then
                    currentElement.Sewer_Calc_Qlocal = Single.Parse(myElement.GetAttribute("CALC_QLOCAL"))
                    currentElement.Sewer_Calc_Qtotal = Single.Parse(myElement.GetAttribute("CALC_QTOTAL"))
                    currentElement.Sewer_CalcH = Single.Parse(myElement.GetAttribute("CALC_RISE"))
                    currentElement.Sewer_CalcW = Single.Parse(myElement.GetAttribute("CALC_SPAN"))
                    currentElement.Sewer_UsedH = Single.Parse(myElement.GetAttribute("USED_RISE"))
                    currentElement.Sewer_UsedW = Single.Parse(myElement.GetAttribute("USED_SPAN"))
                    currentElement.Sewer_CapV = Single.Parse(myElement.GetAttribute("CAPACITY_V"))
                    currentElement.Sewer_CapA = Single.Parse(myElement.GetAttribute("CAPACITY_A"))
                    currentElement.Sewer_CapP = Single.Parse(myElement.GetAttribute("CAPACITY_P"))
                    currentElement.Sewer_CapD = Single.Parse(myElement.GetAttribute("CAPACITY_D"))
                    currentElement.Sewer_PressV = Single.Parse(myElement.GetAttribute("PRESS_V"))
                    currentElement.Sewer_PressA = Single.Parse(myElement.GetAttribute("PRESS_A"))
                    currentElement.Sewer_PressP = Single.Parse(myElement.GetAttribute("PRESS_P"))
                    currentElement.Sewer_PressD = Single.Parse(myElement.GetAttribute("PRESS_D"))
                    currentElement.Sewer_NormV = Single.Parse(myElement.GetAttribute("NORM_V"))
                    currentElement.Sewer_NormA = Single.Parse(myElement.GetAttribute("NORM_A"))
                    currentElement.Sewer_NormP = Single.Parse(myElement.GetAttribute("NORM_P"))
                    currentElement.Sewer_NormD = Single.Parse(myElement.GetAttribute("NORM_D"))
                    currentElement.Sewer_NormFr = Single.Parse(myElement.GetAttribute("NORM_FR"))
                    currentElement.Sewer_CritV = Single.Parse(myElement.GetAttribute("CRIT_V"))
                    currentElement.Sewer_CritA = Single.Parse(myElement.GetAttribute("CRIT_A"))
                    currentElement.Sewer_CritP = Single.Parse(myElement.GetAttribute("CRIT_P"))
                    currentElement.Sewer_CritD = Single.Parse(myElement.GetAttribute("CRIT_D"))
                    currentElement.Sewer_Hb = Single.Parse(myElement.GetAttribute("BEND_LOSS"))
                    currentElement.Sewer_Hm = Single.Parse(myElement.GetAttribute("LAT_LOSS"))
                    currentElement.Sewer_Hf = Single.Parse(myElement.GetAttribute("FRIC_LOSS"))
                    currentElement.Sewer_Luw = Single.Parse(myElement.GetAttribute("LUW"))
                    currentElement.Sewer_WD = Single.Parse(myElement.GetAttribute("HGL_D"))
                    currentElement.Sewer_ED = Single.Parse(myElement.GetAttribute("EGL_D"))
                    currentElement.Sewer_WU = Single.Parse(myElement.GetAttribute("HGL_U"))
                    currentElement.Sewer_EU = Single.Parse(myElement.GetAttribute("EGL_U"))

                ElseIf myElement.Name = "MANHOLE_SUPP" Then

                    currentElement.Basin_To = Single.Parse(myElement.GetAttribute("INITIAL_TIME"))
                    currentElement.Basin_Tf = Single.Parse(myElement.GetAttribute("TRAVEL_TIME"))
                    currentElement.Basin_Tc = Single.Parse(myElement.GetAttribute("BASIN_TC"))
                    currentElement.Basin_I = Single.Parse(myElement.GetAttribute("BASIN_I"))
                    currentElement.Manhole_Tc = Single.Parse(myElement.GetAttribute("MANHOLE_TC"))
                    currentElement.Manhole_I = Single.Parse(myElement.GetAttribute("MANHOLE_I"))

                ElseIf myElement.Name = "EXCAVATION" Then

                    currentElement.ExInfo_Wd = Single.Parse(myElement.GetAttribute("TOPWIDTH_D"))
                    currentElement.ExInfo_Hd = Single.Parse(myElement.GetAttribute("DEPTH_D"))
                    currentElement.ExInfo_Hcd = Single.Parse(myElement.GetAttribute("COVER_D"))
                    currentElement.ExInfo_Wu = Single.Parse(myElement.GetAttribute("TOPWIDTH_U"))
                    currentElement.ExInfo_Hu = Single.Parse(myElement.GetAttribute("DEPTH_U"))
                    currentElement.ExInfo_Hcu = Single.Parse(myElement.GetAttribute("COVER_U"))
                    currentElement.ExInfo_t = Single.Parse(myElement.GetAttribute("THICKNESS"))
                    currentElement.ExInfo_bed = Single.Parse(myElement.GetAttribute("BED"))
                    currentElement.ExInfo_Wb = Single.Parse(myElement.GetAttribute("BOTTOMWIDTH"))
                    currentElement.ExInfo_Vex = Single.Parse(myElement.GetAttribute("VOLUME"))

                End If

            Next

        End Sub

        ''' <summary>
        ''' This is the second load pass. It links a pair to its parent and children by resolving
        ''' the keys saved in CONNECTIONS through the container's Elements. It returns False when
        ''' the XML belongs to another key, has no CONNECTIONS, or names a child that cannot be
        ''' found.
        ''' </summary>
        Public Shared Shadows Function Connect_From_XML(ByRef current_element As ManholeSewer, ByVal my_xml_element As XmlElement) As Boolean

            ' The XML must be the element saved for this same pair. Otherwise nothing is linked
            ' and the result is False.
            If my_xml_element.GetAttribute("KEY") = current_element.Key Then

                Dim parent_element As FSAGUIElement
                Dim child_element As FSAGUIElement
                Dim myElement As XmlElement
                Dim numChildren As Integer

                For Each myElement In my_xml_element.ChildNodes

                    If myElement.Name = "CONNECTIONS" Then

                        ' The parent is looked up by its stored key, which is the empty string for
                        ' a root element.
                        parent_element = current_element.Container.Elements(myElement.GetAttribute("PARENT"))
                        current_element.Parent = parent_element

                        Dim num_child As String = myElement.GetAttribute("NUM_CHILDREN")
                        ' The child count passes the full Integer range as the bounds for the
                        ' conversion.
                        numChildren = num_child.as_integer( _
                                    Integer.MinValue, _
                                    Integer.MaxValue)

                        Dim nthChild As Integer
                        Dim childName As String

                        ' A count of zero or less skips the loop, and the function returns True
                        ' with no children added.
                        For nthChild = 1 To numChildren

                            childName = "CHILD_" & nthChild.ToString
                            child_element = current_element.Container.Elements(myElement.GetAttribute(childName))

                            If Not child_element Is Nothing Then
                                current_element.Children.AddElement(child_element)
                            Else
                                ' The function stops at the first unresolved child. Children added
                                ' before that point stay attached, and the parent has already been
                                ' set.
                                Return False
                            End If

                        Next

                        ' Only the first CONNECTIONS element is processed.
                        Return True

                    End If

                Next

            End If

            ' Reached when the key differs or no CONNECTIONS element exists.
            Return False

        End Function

#End Region 'Save & load 

    End Class 'ManholeSewer 

#Region "Profile Class Definitions..."

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The class represents a FSA_GUI_Profile, and all related functions.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    <Serializable()> Partial Public Class Profile

#Region "Local variables..."

        Protected Const m_manhole_radius As Single = 2.0

        Protected m_name As String

        Protected m_last_hash As Byte()
        '  with thishash, you can tell when a change has been made that requires an
        '  update before the draw, or if segments hae been slect/unselect, and thus only a redraw is required.

        Protected m_Phys_Prof_Area As RectangleF   '   where the profile is defined.

        'height halfwidth boundaries of objects, with minimums for the three different display types on the low end
        '  (all objects must display all three lines, even if it is of zero height).
        Protected m_max_height As Double
        Protected m_min_height As Double
        Protected m_max_egl As Double
        Protected m_min_egl As Double
        Protected m_max_hgl As Double
        Protected m_min_hgl As Double


#End Region 'Local variables 

#Region "Properties & Methods..."

        <Browsable(True), _
        Description("Profile Name"), _
        Category("A) Profile Description"), _
        MergableProperty(False)> _
        Public Property Name() As String
            Set(ByVal value As String)
                m_name = value
            End Set
            Get
                Return m_name
            End Get
        End Property

        <Category("A) Profile Description"), _
        Description("Status of the Profile"), _
        MergableProperty(False), _
        Browsable(True)> _
        Public ReadOnly Property Is_Valid() As Boolean
            Get
                ' And does not short-circuit, so Validate_Path runs even when Validate_Data fails.
                Return Validate_Data(Me) And Validate_Path(Me)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property Container() As FSASystem
            Get
                ' Returns Nothing until something assigns the container, since the constructor
                ' clears it.
                Return m_container
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property get_start() As FSAGUIElement
            Get
                Return m_start_element
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property get_end() As FSAGUIElement
            Get
                Return m_end_element
            End Get
        End Property

        '  This is the amount of project space that is used - all objects must be within this rectangle.
        '  This space does not get exceeded when all sections are selected for viewing.

        <Browsable(False)> _
        Public ReadOnly Property get_physical_extents() As RectangleF
            Get
                ' RectangleF is a structure, so callers get a copy, and changing it does not move
                ' the stored extents.
                Return m_Phys_Prof_Area
            End Get
        End Property


        ''' <summary>
        ''' Starts a profile with only a name: the container, start and end elements, hash and data
        ''' list all begin as Nothing.
        ''' </summary>
        Public Sub New(ByVal name As String)

            m_name = name
            m_container = Nothing
            m_last_hash = Nothing

            m_end_element = Nothing
            m_start_element = Nothing

            m_profile_data_list = Nothing

            m_Phys_Prof_Area = New RectangleF

            m_name = name

            m_container = Nothing
            m_last_hash = Nothing

            m_start_element = Nothing
            m_end_element = Nothing

            m_profile_data_list = Nothing

            m_Phys_Prof_Area = New RectangleF

            ' The bounds start as NaN rather than zero, and any comparison with NaN is false until
            ' real values are assigned.
            m_max_height = Double.NaN
            m_min_height = Double.NaN
            m_max_egl = Double.NaN
            m_min_egl = Double.NaN
            m_max_hgl = Double.NaN
            m_min_hgl = Double.NaN

        End Sub

        ''' <summary>
        ''' Expects Name to be non-Nothing, because reading Length on Nothing throws. An empty name
        ''' shows as "Unnamed Profile".
        ''' </summary>
        Public Overrides Function ToString() As String

            If Me.Name.Length > 0 Then
                Return Me.Name
            Else
                Return "Unnamed Profile"
            End If

        End Function

        ''' <summary>
        ''' Drops the profile data list, which stays Nothing until it is assigned again.
        ''' </summary>
        Public Sub reset()

            If Not m_profile_data_list Is Nothing Then
                m_profile_data_list = Nothing
            End If

        End Sub

#End Region 'Properties & Methods 

    End Class 'Profile 

#End Region 'Profile Class Definitions... 

End Class 'QUALEZASystem 
