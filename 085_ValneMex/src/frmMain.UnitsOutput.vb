' Builds the units-output block of an outgoing XML request. GetUnitsOutput takes the document
' being built, the request's root element and a spec version, and returns a new element holding
' one named setting child per unit. It picks the values from form-level fields. The root's name,
' and for fuel roots its _Eg_Option_ attribute, decides which settings appear and which per-leg
' fields (_Dest, _ToAlt, _LandAlt1 and so on) feed them. The method only creates nodes: the caller
' must insert the result into the document and must also handle Nothing.
Option Explicit On
Option Strict On

Imports System.Net                        'for Dns
Imports System.Runtime.InteropServices    'for Marshal
Imports Microsoft.VisualBasic.Compatibility
Imports System.Xml 'for XmlDocument
Imports System.Windows.Forms
Imports ValneMex.EagleInteropServices
Imports System.Math
Imports System.Net.Sockets

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns an element created by x but not yet attached to anything. The root is only read,
    ''' through its Name and, for fuel roots, its option attribute, and is never modified. Nodes
    ''' made by one XmlDocument can only be inserted into that same document, so the caller must
    ''' append the result somewhere inside x's tree. x is passed ByRef but is never reassigned here.
    ''' </summary>
    Private Function GetUnitsOutput(ByRef x As XmlDocument, ByVal root As XmlElement, ByVal specVer As String) As XmlElement
        ' One Try covers the version test and every branch, so any exception thrown while building
        ' ends in the logged Nothing at the bottom rather than reaching the caller.
        Try
            ' AndAlso stops CInt from running on non-numeric text such as "abc", which would
            ' throw. CInt rounds, so "11.6" becomes 12 and passes, while "11" or "11.4" take the
            ' Nothing path. A numeric string too large for Integer, such as "99999999999", passes
            ' IsNumeric, but CInt then throws OverflowException, which the Catch turns into a
            ' logged Nothing.
            If IsNumeric(specVer) AndAlso CInt(specVer) > 11 Then
                dbg.Log(_Eg_DEBUG_)
                ' unitsOut is built detached and only handed back at the end. If no Case matches,
                ' it is returned with no children rather than as Nothing.
                Dim unitsOut As XmlElement = x.CreateElement(_Eg_Unit_Out_)
                ' setting and nameAttr are reused as variables only. Each setting is a freshly
                ' created node, because AppendChild would move an already attached element, and an
                ' attribute already owned by one element cannot be appended to another.
                Dim setting As XmlElement
                Dim nameAttr As XmlAttribute
                ' Select Case True runs only the first Case whose expression is True. Each fuel
                ' case tests the same option attribute against its own constant, so if two of
                ' those constants had the same value, only the earlier case would ever run.
                Select Case True
                    ' This root gets just two settings, an elevation unit and then a weight unit,
                    ' with no direction, pressure, speed or temperature.
                    Case root.Name = _Eg_Weight_And_Balance_
                        setting = x.CreateElement(_Eg_Setting_)
                        ' Every setting is identified by a name attribute whose text is one of the
                        ' _Eg_ constants. The unit value goes in the element's inner text.
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Elevation_Label_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundElevationType = ElevationTypes.None) Then
                            ' CStr turns the stored value into text, Enum.Parse reads that text
                            ' back as an ElevationTypes member, and ToString yields the member's
                            ' name. Enum.Parse accepts either a name or digits, so if CStr gives
                            ' "2", the output is the name of the member numbered 2. Digits that
                            ' match no defined member come back unchanged as digits, and text that
                            ' matches no name throws ArgumentException into the Catch.
                            setting.InnerText = [Enum].Parse(GetType(ElevationTypes), CStr(inboundElevationType)).ToString
                        Else
                            ' If no inbound elevation type is set, the constant _Eg_Feet_ is
                            ' written. There is no database-level fallback for elevation, unlike
                            ' weight and speed.
                            setting.InnerText = _Eg_Feet_
                        End If
                        ' Settings are appended in the order they are built, so the child order
                        ' inside unitsOut is fixed for each branch.
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType = WeightTypes.None) Then
                            ' Here ToString is taken straight from the field, without the
                            ' Enum.Parse round trip used for elevation and direction.
                            setting.InnerText = inboundWeightType.ToString
                        Else
                            ' When the inbound weight is None, dbWeightType is written without any
                            ' check of its own. The speed fallback below adds a third, constant
                            ' level instead.
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' The comma makes this Case match when the root name equals either constant.
                    ' Both roots then get the same five settings in this order: direction,
                    ' pressure, speed, temperature, weight.
                    Case root.Name = _Eg_Dispatch_Weather_, root.Name = _Eg_ATIS_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        ' Weather and ATIS take the direction unit from fpcTo with ApTypes.None,
                        ' whereas every fuel case below calls fpcLd with the ApTypes member for
                        ' its own leg. The same CStr and Enum.Parse round trip as for elevation
                        ' turns the returned value into a DirectionTypes name.
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcTo.WindDirUnit(EagleInteropServices.ApTypes.None))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        ' The pressure unit is written from qnhUnit with no None check and no
                        ' fallback. Each fuel case reads its own suffixed qnhUnit_ field instead.
                        setting.InnerText = qnhUnit.ToString
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)

                        ' Speed uses a three-level fallback: the inbound value if it is not None,
                        ' otherwise the db value if that is not None, otherwise the constant
                        ' _Eg_SpeedType_Standard_. For example, inbound None with db set writes
                        ' the db value's text, and both None writes the constant. Every fuel case
                        ' repeats this rule with its own suffixed pair of fields.
                        If Not (inboundSpeedType = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType.ToString
                        Else
                            If Not (dbSpeedType = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        ' Temperature is never looked up: every branch that emits it writes the
                        ' constant _Eg_Celsius_Degrees_.
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        ' This uses the same weight rule as the _Eg_Weight_And_Balance_ branch and
                        ' reads the same unsuffixed fields.
                        If Not (inboundWeightType = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' Each fuel case emits the same five settings in the same order as the weather
                    ' branch; only the option constant, the ApTypes member and the suffix of the
                    ' fields read change. This one pairs _Eg_Fuel_Available_ with ApTypes.Dest and
                    ' the _Dest fields.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_Available_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        ' fpcLd replaces fpcTo from here down, and the ApTypes argument selects
                        ' which leg's direction unit is returned before the Enum.Parse round trip.
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.Dest))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        ' qnhUnit_Dest is written unchecked, like qnhUnit in the weather branch.
                        setting.InnerText = qnhUnit_Dest.ToString
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)

                        ' The three-level speed rule here reads the _Dest pair, falling back to
                        ' _Eg_SpeedType_Standard_ only when both are None.
                        If Not (inboundSpeedType_Dest = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_Dest.ToString
                        Else
                            If Not (dbSpeedType_Dest = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_Dest.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_Dest = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_Dest.ToString
                        Else
                            ' In every fuel case, the inbound weight is read per leg (here
                            ' inboundWeightType_Dest), but the fallback is the single shared
                            ' dbWeightType.
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' _Eg_Fuel_To_Alt_ pairs with ApTypes.TakeAlt and the _ToAlt fields. The eight
                    ' fuel cases share no helper, so a change to one usually has to be repeated in
                    ' the other seven.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_To_Alt_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.TakeAlt))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = qnhUnit_ToAlt.ToString
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)
                        ' The speed rule reads the _ToAlt inbound and db pair before the standard
                        ' constant.
                        If Not (inboundSpeedType_ToAlt = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_ToAlt.ToString
                        Else
                            If Not (dbSpeedType_ToAlt = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_ToAlt.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_ToAlt = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_ToAlt.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' _Eg_Fuel_To_Land_Alt1_ pairs with ApTypes.LandAlt1 and the _LandAlt1 fields,
                    ' with the same five-setting layout.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_To_Land_Alt1_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.LandAlt1))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = qnhUnit_LandAlt1.ToString
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundSpeedType_LandAlt1 = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_LandAlt1.ToString
                        Else
                            If Not (dbSpeedType_LandAlt1 = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_LandAlt1.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_LandAlt1 = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_LandAlt1.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' _Eg_Fuel_To_Land_Alt2_ pairs with ApTypes.LandAlt2 and the _LandAlt2 fields.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_To_Land_Alt2_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.LandAlt2))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = qnhUnit_LandAlt2.ToString
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundSpeedType_LandAlt2 = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_LandAlt2.ToString
                        Else
                            If Not (dbSpeedType_LandAlt2 = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_LandAlt2.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_LandAlt2 = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_LandAlt2.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' _Eg_Fuel_To_Refile_Dest_ pairs with ApTypes.RefileDest and the _RefileDest
                    ' fields.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_To_Refile_Dest_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.RefileDest))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = qnhUnit_RefileDest.ToString
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundSpeedType_RefileDest = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_RefileDest.ToString
                        Else
                            If Not (dbSpeedType_RefileDest = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_RefileDest.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_RefileDest = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_RefileDest.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)

                    ' _Eg_Fuel_To_Refile_Alt1_ pairs with ApTypes.RefileAlt1 and the _RefileAlt1
                    ' fields.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_To_Refile_Alt1_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)

                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.RefileAlt1))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = qnhUnit_RefileAlt1.ToString
                        unitsOut.AppendChild(setting)


                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundSpeedType_RefileAlt1 = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_RefileAlt1.ToString
                        Else
                            If Not (dbSpeedType_RefileAlt1 = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_RefileAlt1.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_RefileAlt1 = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_RefileAlt1.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' _Eg_Fuel_To_Refile_Alt2_ pairs with ApTypes.RefileAlt2 and the _RefileAlt2
                    ' fields.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_To_Refile_Alt2_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.RefileAlt2))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = qnhUnit_RefileAlt2.ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundSpeedType_RefileAlt2 = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_RefileAlt2.ToString
                        Else
                            If Not (dbSpeedType_RefileAlt2 = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_RefileAlt2.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_RefileAlt2 = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_RefileAlt2.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                    ' _Eg_Fuel_To_Enrt_Alt_ pairs with ApTypes.EnrtAlt, but the fields it reads
                    ' end in _EnrAlt. Search for both spellings when changing this leg.
                    Case root.Name = _Eg_Fuel_ AndAlso root.GetAttribute(_Eg_Option_) = _Eg_Fuel_To_Enrt_Alt_
                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Direction_Output_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = [Enum].Parse(GetType(DirectionTypes), CStr(fpcLd.WindDirUnit(EagleInteropServices.ApTypes.EnrtAlt))).ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_PressureSetting_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = qnhUnit_EnrAlt.ToString
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Speed_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundSpeedType_EnrAlt = SpeedTypes.None) Then
                            setting.InnerText = inboundSpeedType_EnrAlt.ToString
                        Else
                            If Not (dbSpeedType_EnrAlt = SpeedTypes.None) Then
                                setting.InnerText = dbSpeedType_EnrAlt.ToString
                            Else
                                setting.InnerText = _Eg_SpeedType_Standard_
                            End If
                        End If
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Temperature_Out_
                        setting.Attributes.Append(nameAttr)
                        setting.InnerText = _Eg_Celsius_Degrees_
                        unitsOut.AppendChild(setting)

                        setting = x.CreateElement(_Eg_Setting_)
                        nameAttr = x.CreateAttribute(_Eg_Name_)
                        nameAttr.InnerText = _Eg_Weight_Out_
                        setting.Attributes.Append(nameAttr)
                        If Not (inboundWeightType_EnrAlt = WeightTypes.None) Then
                            setting.InnerText = inboundWeightType_EnrAlt.ToString
                        Else
                            setting.InnerText = dbWeightType.ToString
                        End If
                        unitsOut.AppendChild(setting)
                End Select
                ' This return is reached for any version above 11, including when no Case matched.
                ' In that case the caller gets an element with no settings, not Nothing.
                Return unitsOut
            Else
                ' For versions of 11 or below, and for non-numeric versions, no units block is
                ' produced at all, so the caller must test for Nothing before appending.
                Return Nothing
            End If
        Catch ex As Exception
            ' The fixed _Eg_Unit_Err_ entry is logged before the exception message, so the message
            ' in the log always follows that marker.
            dbg.Log(_Eg_Unit_Err_)
            dbg.Log(ex.Message)
            ' On any failure, nodes already created by x stay detached and are dropped. The caller
            ' sees only Nothing, the same result as for an unsupported version.
            Return Nothing
        End Try

    End Function
End Class
