' Reads the ghosted, fly and projection settings from a configuration, sets the palette's Ghosted,
' Fly and ProjecttionPerspective from them, and marks each one as fixed or open. It then builds a
' single navigation ribbon group and adds it to the tab. The group holds large buttons with
' drop-down menus, toggle buttons, a projection option set and small buttons. Settings that are
' fixed get no toggle or option set. Several early returns leave the tab untouched.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.NavigationRibbonTab from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Each setting takes one of four known values. Two of them only set the property, while
        ''' the other two set it and also mark it fixed. An unknown value leaves the setting open,
        ''' with ghosted and fly turned off and projection set to perspective.
        ''' </summary>
        Private Sub InitPreRibbonTabNavigationView(configuration As ModuleConfiguration, ByRef tab As RibbonTab)
            Dim optionValue As String
            Dim ghostedFixed As Boolean, projectionFixed As Boolean, hasGhostedSetting As Boolean, flyFixed As Boolean
            Dim smallButton1 As RibbonButton, smallButton2 As RibbonButton
            Dim menuItem As RibbonMenuItem
            Dim hasProjectionSetting As Boolean
            Dim projectionOptions As RibbonOptionSet
            Dim group As RibbonGroup
            Dim option1 As RibbonOption, option2 As RibbonOption

            ' Everything starts open and unread, so a configuration that skips the first block
            ' still reaches the later checks with no setting fixed.
            optionValue = String.Empty
            ghostedFixed = False
            projectionFixed = False
            hasGhostedSetting = False
            flyFixed = False
            hasProjectionSetting = False
            projectionOptions = Nothing

            ' The ghosted and fly block runs only when yqMdhyw45I2KpWawVKV returns True for the
            ' GetText(20678) key. If it does not, the sub continues only when the same check
            ' passes for the projection key GetText(21620), and otherwise returns at once.
            If yqMdhyw45I2KpWawVKV(configuration, GetText(20678)) Then
                ' When the ghosted value is missing, ghosted is fixed but Ghosted is not assigned,
                ' so the property keeps its earlier value.
                If Not configuration.TryGetValue(GetText(20678), optionValue) Then
                    ghostedFixed = True
                    hasGhostedSetting = False
                Else
                    ' For example, GetText(20850) sets Ghosted to True and fixes it, so no ghosted
                    ' toggle is built later. GetText(21684) also sets True but leaves the toggle
                    ' in place.
                    Select Case optionValue
                        Case GetText(21610)
                            Ghosted = False
                        Case GetText(21684)
                            Ghosted = True
                        Case GetText(20850)
                            Ghosted = True
                            ghostedFixed = True
                        Case GetText(27934)
                            Ghosted = False
                            ghostedFixed = True
                        Case Else
                            Ghosted = False
                    End Select
                    ' This flag is set for every value that was read, fixed or not. It only feeds
                    ' the later check that at least one setting was read.
                    hasGhostedSetting = True
                End If

                ' Fly uses the same four values, but it has no "setting read" flag, so fly never
                ' decides whether the group is built at all.
                If Not configuration.TryGetValue(GetText(21692), optionValue) Then
                    flyFixed = True
                Else
                    Select Case optionValue
                        Case GetText(21610)
                            Fly = False
                        Case GetText(21684)
                            Fly = True
                        Case GetText(20850)
                            Fly = True
                            flyFixed = True
                        Case GetText(27934)
                            Fly = False
                            flyFixed = True
                        Case Else
                            Fly = False
                    End Select
                End If
            ElseIf Not yqMdhyw45I2KpWawVKV(configuration, GetText(21620)) Then
                Return
            End If

            ' Projection is read whether or not the ghosted block ran. The two open values also
            ' create the option set, passing GetText(26874) or GetText(26914) to match the chosen
            ' projection. An unknown value behaves like the perspective case.
            If Not configuration.TryGetValue(GetText(21620), optionValue) Then
                projectionFixed = True
                hasProjectionSetting = False
            Else
                Select Case optionValue
                    Case GetText(21660)
                        ProjecttionPerspective = True
                        projectionOptions = New RibbonOptionSet(GetText(27972), GetText(26874))
                    Case GetText(21672)
                        ProjecttionPerspective = False
                        projectionOptions = New RibbonOptionSet(GetText(27972), GetText(26914))
                    ' In the fixed cases projectionOptions stays Nothing. The option set is used
                    ' later only when projectionFixed is False.
                    Case GetText(28004)
                        ProjecttionPerspective = False
                        projectionFixed = True
                    Case GetText(27820)
                        ProjecttionPerspective = True
                        projectionFixed = True
                    Case Else
                        ProjecttionPerspective = True
                        projectionOptions = New RibbonOptionSet(GetText(27972), GetText(26874))
                End Select
                hasProjectionSetting = True
            End If

            ' There are three exits, checked in this order. First, the GetText(26980) key must
            ' pass yqMdhyw45I2KpWawVKV. Second, ghosted or projection must have been read. Third,
            ' they must not both be fixed; for example, GetText(20850) for ghosted and
            ' GetText(28004) for projection fix both, and no group is added.
            If Not yqMdhyw45I2KpWawVKV(configuration, GetText(26980)) Then Return
            If Not hasGhostedSetting AndAlso Not hasProjectionSetting Then Return
            If ghostedFixed AndAlso projectionFixed Then Return

            group = New RibbonGroup(GetText(28030), dBm9SqnnkioBFXtGH0J())

            Dim config As ModuleConfiguration = configuration
            Dim key As Object = GetText(28060)
            Dim largeButton1 As RibbonButton, largeButton2 As RibbonButton, largeButton3 As RibbonButton
            Dim subMenuItem As RibbonMenuItem
            Dim value As String = GetText(28082)
            ' keyMissing is True when the GetText(28060) key is absent, and it decides whether the
            ' fourth large button is built.
            Dim keyMissing As Boolean = Not config.TryGetValue(key, value)

            ' Three large buttons are always added first, so they lead the group.
            largeButton1 = New RibbonButton(GetText(27206), WwDI8OnmcwEGgUWVear(), RibbonButtonSize.Large, False, R2JBBmnIASSuHT5PPFp(), u6egAknYkySfZbgib5p())
            GetGroupTools(group).Add(largeButton1)
            largeButton2 = New RibbonButton(GetText(27234), pfNtI4nPkvZdSYoXAVK(), RibbonButtonSize.Large, False, jfLHEvnLveqB8MrADGJ(), h77gopnR2Mf3ieFnIXA())
            GetGroupTools(group).Add(largeButton2)
            largeButton3 = New RibbonButton(GetText(28098), D41ACTnSMVnBkHFMhyB(), RibbonButtonSize.Large, False, uXy7VvnEZUeseDr6lBs(), jss5nxnrZ1jYUTWKntc())
            GetGroupTools(group).Add(largeButton3)

            ' subMenuItem is added to the third button's menu before the variable is reassigned.
            ' The menu therefore holds six items, in the order of these lines.
            subMenuItem = New RibbonMenuItem(GetText(27258), xDOFl4nuJU1nm3rf6hZ(), False, USOQT8ne3fd4MZLV0EH(), soS1GNnvw3FUQQZJFd3())
            AddMenuItem(GetMenuItems(largeButton3), subMenuItem)
            subMenuItem = New RibbonMenuItem(GetText(27278), aAp06gnof0KL3PuDUY6(), False, d2eVKXngusRRDAQFLTI(), NKKFXOnMUp77QGwpojX())
            AddMenuItem(GetMenuItems(largeButton3), subMenuItem)
            subMenuItem = New RibbonMenuItem(GetText(27304), Ahs43ynTeYwSNXqwNXv(), False, hy3vlOnDyGgYOx0IhiH(), I01rq4nig9wDlySkjvf())
            AddMenuItem(GetMenuItems(largeButton3), subMenuItem)
            subMenuItem = New RibbonMenuItem(GetText(27326), cepOxDn3f0o1l6QE7Mo(), False, y4b5ptnprPW9l6Mgl2t(), HIKB1wnFOCAtyxYN1eb())
            AddMenuItem(GetMenuItems(largeButton3), subMenuItem)
            subMenuItem = New RibbonMenuItem(GetText(27350), fCCbKJnbDuVBoHpVPjP(), False, MhZOdHnQUm6MQPCO0ju(), MxVx0InB5l1YE84cfJ3())
            AddMenuItem(GetMenuItems(largeButton3), subMenuItem)
            subMenuItem = New RibbonMenuItem(GetText(27374), Yu6wEbnWuJEwH6LXwcm(), False, aIxQlYnVhnH5s1BcYZI(), GtGVBgny052nFKTyr9L())
            AddMenuItem(GetMenuItems(largeButton3), subMenuItem)

            ' When the key is absent, the fourth large button is stored in the DFLLNY7W28 field
            ' rather than a local and receives seven menu items.
            If keyMissing Then
                DFLLNY7W28 = New RibbonButton(GetText(28060), yK45s2n9tdnkIPLr5I9(), RibbonButtonSize.Large, False, pSpaHfn2K0HdTbv987r(), cfmNLgxRr1e7ue8pYLc(FLUr3JnHnwNjAkbwXd0(), BFUsLKnhUbLP3P2eQp8()))
                GetGroupTools(group).Add(DFLLNY7W28)
                menuItem = New RibbonMenuItem(GetText(27432), BCEbtynznhrq2bYaoqy(), False, YA7smrmkseFjTx1bJed(), MfTwCjmqYX1SEhAfbn1())
                AddMenuItem(GetMenuItems(DFLLNY7W28), menuItem)
                menuItem = New RibbonMenuItem(GetText(27458), iV8hqam6fbcblHEtRDl(), False, YfMeQqmA6xp2am5PVCo(), KnBjWimKKgZ2j6PW9TR())
                AddMenuItem(GetMenuItems(DFLLNY7W28), menuItem)
                menuItem = New RibbonMenuItem(GetText(27484), vttKVfmXm7xhrOsbcMK(), False, sUAPcomdfKyT5aTX108(), KuvjS5mjpF3WnBA260u())
                AddMenuItem(GetMenuItems(DFLLNY7W28), menuItem)
                menuItem = New RibbonMenuItem(GetText(27510), u4GPWTm8L8Brq4nQoJu(), False, lxpjo6mt41VtxYG8OE1(), SJnIrQmf3ERra7vyhg1())
                AddMenuItem(GetMenuItems(DFLLNY7W28), menuItem)
                menuItem = New RibbonMenuItem(GetText(27536), GtfAatmO5xIa7sXj4Wm(), False, qjC3okmGjtNmjPZmvJL(), LDtxR4m1KI4HhEDKfEe())
                AddMenuItem(GetMenuItems(DFLLNY7W28), menuItem)
                menuItem = New RibbonMenuItem(GetText(27562), wwyf2Jm72VbqEkO1CTa(), False, fgUF9FmCbsIwwAZn1di(), BunPmAmNSa5MkSiQyTN())
                AddMenuItem(GetMenuItems(DFLLNY7W28), menuItem)
                menuItem = New RibbonMenuItem(GetText(27590), a3KZxsmwE1VeqCOxbcx(), False, hlIjF3mJrDROAqeDppe(), WAgJNFmx4SfWV9NPfBF())
                AddMenuItem(GetMenuItems(DFLLNY7W28), menuItem)
            End If

            ' The toggle is built only for an open setting, and it starts from the value of Fly
            ' set above, so the button matches the configuration.
            If Not flyFixed Then
                _flyToggleButton = New RibbonToggleButton(GetText(26952), cK5kSWml50aP8QJeA7L(), oTCR8Xm4pdfEtuXVqT8(), RibbonButtonSize.Large, FA2JSFm5teihHwlYcOI(), qRHYrMmUUX7PLNPNpEv(), Fly, RCMjJFm0sG0be93Tm92())
                lG05hNmaJXqumhdF74h(_flyToggleButton, True)
                GetGroupTools(group).Add(_flyToggleButton)
            End If

            ' Whether this toggle is added depends only on oYcEx9mnHMuijcgVJsL. It starts on when
            ' GetMouseModeValueGlobal returns MouseModeType.Viewer.
            If oYcEx9mnHMuijcgVJsL(ConfigurationObject) Then
                _viewerModeToggleButton = New RibbonToggleButton(GetText(27396), oSeuW4mmOgP68g5nlKw(), bFKbGkmIekWvw04066Z(), RibbonButtonSize.Large, vknhKqmYBFNyqZe0P9P(), vknhKqmYBFNyqZe0P9P(), GetMouseModeValueGlobal(ConfigurationObject) = MouseModeType.Viewer, P9u0enmcHLJqshcMvtV())
                GetGroupTools(group).Add(_viewerModeToggleButton)
            End If

            If Not ghostedFixed Then
                _ghostedToggleButton = New RibbonToggleButton(GetText(20678), zUmZa3mP8RA2ehNpAjq(), nSY2ycmLPcfHMAiD5pl(), RibbonButtonSize.Large, ieJcHHmRMr3aGt4G2pd(), lkQmPAmSKUEEvJryOMk(), Ghosted, Xsr7mHmExQusyS25xr2())
                lG05hNmaJXqumhdF74h(_ghostedToggleButton, True)
                GetGroupTools(group).Add(_ghostedToggleButton)
            End If

            ' The toggle is handed to hPwgGBJ669qXliARRFy together with Me, then read back through
            ' uEKIddN2St2s71UpPw4(Me) before it is added. Its initial state comes from
            ' kfCyOvNhkUduQZGf05b.
            If D49V3hmrpiIN2T6A368(ConfigurationObject) Then
                hPwgGBJ669qXliARRFy(Me, New RibbonToggleButton(GetText(20718), NSET1ImuOHDmVXtPLps(), tYR2nAmeICkk0lnf8UO(), RibbonButtonSize.Large, LhaUVPmvpv75mH0vggj(), MxD7WBmZ8N9eIDmrOIU(), kfCyOvNhkUduQZGf05b(ConfigurationObject), sKkv7emss1vgdBEA4Sg()))
                GetGroupTools(group).Add(uEKIddN2St2s71UpPw4(Me))
            End If

            ' projectionOptions is never Nothing here, because every open branch above created it.
            ' Both options are added in the same order whichever argument the set was made with.
            If Not projectionFixed Then
                option1 = New RibbonOption(GetText(26874), EIBOu5motsE2BjtlqFG(), xjHDTpmgXF2evvJHjON())
                option2 = New RibbonOption(GetText(26914), Xj0qlrmMrONDd4Xm3IO(), yybq8TmTwe1jHjlk5u4())
                AddOption(GetOptions(projectionOptions), option1)
                AddOption(GetOptions(projectionOptions), option2)
                GetGroupTools(group).Add(projectionOptions)
            End If

            ' This small button is passed ghostedFixed through lG05hNmaJXqumhdF74h, the same call
            ' that receives True for the fly and ghosted toggles.
            smallButton1 = New RibbonButton(GetText(26980), n416kdmiELXH4WFFGcQ(), RibbonButtonSize.Small, False, cW9iynm3TiC0lEI5X2e(), t3apwimpTJOW7Locidu())
            lG05hNmaJXqumhdF74h(smallButton1, ghostedFixed)
            GetGroupTools(group).Add(smallButton1)

            smallButton2 = New RibbonButton(GetText(27150), ceUhJint3N3f3CY1VNL(), RibbonButtonSize.Small, False, zhQTSHmF7l1QRCUfJVI(), XHj8ltmbKsbf45j3WWx())
            GetGroupTools(group).Add(smallButton2)

            ' pThL18UiPF is kept in a field. It takes GetText values where the other buttons take
            ' computed arguments, shares zhQTSHmF7l1QRCUfJVI() with smallButton2, and is passed
            ' False through GWW4Sln4xncNQG1YwLj.
            pThL18UiPF = New RibbonButton(GetText(27172), GetText(28130), RibbonButtonSize.Small, False, zhQTSHmF7l1QRCUfJVI(), GetText(28152))
            GWW4Sln4xncNQG1YwLj(pThL18UiPF, False)
            GetGroupTools(group).Add(pThL18UiPF)

            ' The group reaches the tab only here, so any early return leaves the tab unchanged.
            GetTabGroups(tab).Add(group)
        End Sub

End Class
End Namespace
