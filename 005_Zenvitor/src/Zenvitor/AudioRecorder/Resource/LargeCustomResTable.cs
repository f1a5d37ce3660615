/*
 * Maps every colour, picture and icon that IResTable asks for onto fixed values for the large,
 * double-resolution theme. Colours are built inline with Color.FromArgb or taken from the named
 * Color constants. Pictures and icons are read straight from the ResourceCustom, ResourceEditor
 * and Properties.Resources classes, mostly from entries whose names end in _x2. The class keeps no
 * fields and caches nothing, so each property read re-runs its getter, and there is no setup step
 * or required call order. Many properties return the same colour or the same resource entry, so
 * editing one value changes the look of every name that reads it.
 */
namespace Zenvitor.AudioRecorder.Resource
{
    using System.Drawing;
    using Zenvitor.AudioRecorder.Properties;

    /// <summary>
    /// Has no constructor and no fields, so a plain new LargeCustomResTable() is ready to use at
    /// once and any two instances answer every property identically. Code written against IResTable
    /// can be given this table in place of any other IResTable implementation without change,
    /// because every member below satisfies that interface.
    /// </summary>
    class LargeCustomResTable : IResTable
    {
        #region IResTable Members

        /// <summary>
        /// The three-argument FromArgb sets alpha to 255, so this is an opaque grey of 238 on each
        /// channel (0xee). The same 238 grey is returned by NavigationBackColor,
        /// MainListHeaderBottomBorderColor, ContentSeperatorColor and, written in decimal,
        /// RoundTextBoxNormalBorderColor3, so the header and navigation backgrounds match exactly.
        /// </summary>
        public Color MainWinHeaderBackColor
        {
            get { return Color.FromArgb(0xee, 0xee, 0xee); }
        }


        /// <summary>
        /// In decimal this is 180, 223, 236, a pale blue drawn under the 238 grey header
        /// background. No other property in this table returns this value, so changing it affects
        /// only this one edge.
        /// </summary>
        public Color MainWinHeaderBottomColor
        {
            get { return Color.FromArgb(0xb4, 0xdf, 0xec); }
        }


        /// <summary>
        /// 0x66 is 102 on each channel, darker than the 123 grey (0x7b) used for navigation, list,
        /// content and link text, so header text is drawn in the darkest grey of the theme.
        /// </summary>
        public Color MainWinHeaderForeColor
        {
            get { return Color.FromArgb(0x66, 0x66, 0x66); }
        }

        public Color NavigationBackColor
        {
            get { return Color.FromArgb(0xee, 0xee, 0xee); }
        }


        /// <summary>
        /// Color.Transparent has alpha 0, so a navigation item in its normal state adds no fill of
        /// its own; only the hover state below paints a solid background.
        /// </summary>
        public Color NavigationItemNormalBackColor
        {
            get { return Color.Transparent; }
        }


        /// <summary>
        /// 0x7b is 123 per channel. This grey is shared by MainListHeaderForeColor, both list row
        /// fore colours, ContentForeColor and, written in decimal, LinkNormalColor, so all plain
        /// text in the theme uses one grey.
        /// </summary>
        public Color NavigationItemNormalForeColor
        {
            get { return Color.FromArgb(0x7b, 0x7b, 0x7b); }
        }


        /// <summary>
        /// 0x72, 0xbe, 0xd4 is 114, 190, 212, the accent blue of the theme. It recurs as the list
        /// hover and selected fore colours, ContentHeaderPanelBackColor, ContentHighlightColor,
        /// RoundButtonNormalBackColor, LinkHoverColor and PlayListHeaderBackColor; a hovered
        /// navigation item pairs it with the white fore colour below.
        /// </summary>
        public Color NavigationItemHoverBackColor
        {
            get { return Color.FromArgb(0x72, 0xbe, 0xd4); }
        }


        public Color NavigationItemHoverForeColor
        {
            get { return Color.White; }
        }


        /// <summary>
        /// The list body, its header and the odd rows all return pure white (255, 255, 255), so
        /// only the even rows carry a tint.
        /// </summary>
        public Color MainListBackColor
        {
            get { return Color.White; }
        }


        public Color MainListHeaderBackColor
        {
            get { return Color.White; }
        }


        /// <summary>
        /// The header's bottom border uses the same 238 grey as the window header, so the header
        /// bar is marked off by a single light line on a white list.
        /// </summary>
        public Color MainListHeaderBottomBorderColor
        {
            get { return Color.FromArgb(0xee, 0xee, 0xee); }
        }


        public Color MainListHeaderForeColor
        {
            get { return Color.FromArgb(0x7b, 0x7b, 0x7b); }
        }

        /// <summary>
        /// Even rows are 248 per channel (0xf8) against white odd rows, a step of 7 per channel,
        /// giving faint striping. Both row kinds share the 123 grey fore colour, so only the
        /// background tells them apart.
        /// </summary>
        public Color MainListEvenRowBackColor
        {
            get { return Color.FromArgb(0xf8, 0xf8, 0xf8); }
        }

        public Color MainListEvenRowForeColor
        {
            get { return Color.FromArgb(0x7b, 0x7b, 0x7b); }
        }

        public Color MainListOddRowBackColor
        {
            get { return Color.White; }
        }

        public Color MainListOddRowForeColor
        {
            get { return Color.FromArgb(0x7b, 0x7b, 0x7b); }
        }


        /// <summary>
        /// Hover background is 245, 249, 250 (0xf5, 0xf9, 0xfa), close to white with a slight blue
        /// cast, paired with the accent blue 114, 190, 212 as text colour.
        /// </summary>
        public Color MainListNormalHoverBackColor
        {
            get { return Color.FromArgb(0xf5, 0xf9, 0xfa); }
        }

        public Color MainListNormalHoverForeColor
        {
            get { return Color.FromArgb(0x72, 0xbe, 0xd4); }
        }

        /// <summary>
        /// Selected background is 216, 242, 250 (0xd8, 0xf2, 0xfa), noticeably deeper than the 245,
        /// 249, 250 hover background, while the fore colour stays the same accent blue, so hovered
        /// and selected rows differ only by background.
        /// </summary>
        public Color MainListNormalSelectedBackColor
        {
            get { return Color.FromArgb(0xd8, 0xf2, 0xfa); }
        }

        public Color MainListNormalSelectedForeColor
        {
            get { return Color.FromArgb(0x72, 0xbe, 0xd4); }
        }

        /// <summary>
        /// 0xb2, 0xd9, 0xec is 178, 217, 236 and the fore colour 0x20, 0x7a, 0xcc is 32, 122, 204.
        /// The editing-cell pair and the editing-selected pair return identical values, so a cell
        /// in edit mode looks the same whether or not its row is selected.
        /// </summary>
        public Color MainListEditingCellBackColor
        {
            get { return Color.FromArgb(0xb2, 0xd9, 0xec); }
        }


        public Color MainListEditingCellForeColor
        {
            get { return Color.FromArgb(0x20, 0x7a, 0xcc); }
        }


        public Color MainListEditingSelectedBackColor
        {
            get { return Color.FromArgb(0xb2, 0xd9, 0xec); }
        }


        public Color MainListEditingSelectedForeColor
        {
            get { return Color.FromArgb(0x20, 0x7a, 0xcc); }
        }

        /// <summary>
        /// The content header panel uses the accent blue 114, 190, 212, the same value as hovered
        /// navigation items and normal round buttons.
        /// </summary>
        public Color ContentHeaderPanelBackColor
        {
            get { return Color.FromArgb(0x72, 0xbe, 0xd4); }
        }

        public Color ContentForeColor
        {
            get { return Color.FromArgb(0x7b, 0x7b, 0x7b); }
        }


        public Color ContentHighlightColor
        {
            get { return Color.FromArgb(0x72, 0xbe, 0xd4); }
        }


        /// <summary>
        /// Two separator greys: the normal one is 238 (0xee), matching the header background, and
        /// the dark one is 226 (0xe2), 12 steps darker per channel.
        /// </summary>
        public Color ContentSeperatorColor
        {
            get { return Color.FromArgb(0xee, 0xee, 0xee); }
        }


        public Color ContentSeperatorDarkColor
        {
            get { return Color.FromArgb(0xe2, 0xe2, 0xe2); }
        }


        /// <summary>
        /// Round button backgrounds darken from state to state: normal 114, 190, 212; hover 87,
        /// 166, 189 (0x57, 0xa6, 0xbd); checked 61, 142, 166 (0x3d, 0x8e, 0xa6). Each step lowers
        /// red by about 26, green by 24 and blue by 23, so hover sits about halfway between normal
        /// and checked.
        /// </summary>
        public Color RoundButtonNormalBackColor
        {
            get { return Color.FromArgb(0x72, 0xbe, 0xd4); }
        }

        public Color RoundButtonCheckedBackColor
        {
            get { return Color.FromArgb(0x3d, 0x8e, 0xa6); }
        }

        public Color RoundButtonHoverBackColor
        {
            get { return Color.FromArgb(0x57, 0xa6, 0xbd); }
        }


        /// <summary>
        /// White text is used on all three round button backgrounds above.
        /// </summary>
        public Color RoundButtonForeColor
        {
            get { return Color.White; }
        }

        /// <summary>
        /// The three normal border greys are written in decimal and run from dark to light: 189,
        /// 222 and 238. The lightest equals the 0xee grey used for headers and separators.
        /// </summary>
        public Color RoundTextBoxNormalBorderColor1
        {
            get { return Color.FromArgb(189, 189, 189); }
        }


        public Color RoundTextBoxNormalBorderColor2
        {
            get { return Color.FromArgb(222, 222, 222); }
        }


        public Color RoundTextBoxNormalBorderColor3
        {
            get { return Color.FromArgb(238, 238, 238); }
        }


        /// <summary>
        /// 61, 142, 166 in decimal is the same colour as RoundButtonCheckedBackColor (0x3d, 0x8e,
        /// 0xa6), so a hovered text box border matches a checked round button.
        /// </summary>
        public Color RoundTextBoxHoverBorderColor
        {
            get { return Color.FromArgb(61, 142, 166); }
        }

        /// <summary>
        /// The normal search background 117, 170, 185 occurs only here; on hover it changes to 61,
        /// 142, 166, the same blue as checked round buttons and hovered text box borders.
        /// </summary>
        public Color RoundSearchNormalBackColor
        {
            get { return Color.FromArgb(117, 170, 185); }
        }

        public Color RoundSearchHoverBackColor
        {
            get { return Color.FromArgb(0x3d, 0x8e, 0xa6); }
        }

        /// <summary>
        /// 123 per channel is the 0x7b grey of the list text, and the hover colour 114, 190, 212 is
        /// the accent blue, so a link turns from body grey to the accent on hover.
        /// </summary>
        public Color LinkNormalColor
        {
            get { return Color.FromArgb(123, 123, 123); }
        }

        public Color LinkHoverColor
        {
            get { return Color.FromArgb(114, 190, 212); }
        }

        /// <summary>
        /// Alpha 0, so the spectrum area paints no background fill of its own.
        /// </summary>
        public Color SpectrumBackColor
        {
            get { return Color.Transparent; }
        }

        /// <summary>
        /// 197, 219, 223 is used only for the feedback bands and appears nowhere else in the table.
        /// </summary>
        public Color FeedBackBandsColor
        {
            get { return Color.FromArgb(197, 219, 223); }
        }

        /// <summary>
        /// The passed part of the bar is 181, 204, 222 (0xb5, 0xcc, 0xde) and the future part 217,
        /// 221, 222 (0xd9, 0xdd, 0xde); the blue channel is 222 in both, so they differ in red and
        /// green only.
        /// </summary>
        public Color ProcessBarPassed
        {
            get { return Color.FromArgb(0xb5, 0xcc, 0xde); }
        }

        public Color ProcessBarFuture
        {
            get { return Color.FromArgb(0xd9, 0xdd, 0xde); }
        }

        /// <summary>
        /// The two-argument FromArgb keeps white's RGB and replaces only alpha, giving alpha 178
        /// out of 255, about 70 percent opaque. It is the only partly transparent colour in the
        /// table other than the two fully transparent ones.
        /// </summary>
        public Color IndexControlBackColor
        {
            get { return Color.FromArgb(178, Color.White); }
        }
        
        /// <summary>
        /// Play list header uses the accent blue with white text, the same pairing as a hovered
        /// navigation item.
        /// </summary>
        public Color PlayListHeaderBackColor
        {
            get { return Color.FromArgb(114, 190, 212); }
        }
        
        public Color PlayListHeaderForeColor
        {
            get { return Color.White; }
        }

        /// <summary>
        /// HoverRedColor is 212, 114, 114 and DownRedColor 176, 95, 95, a darker red for the
        /// pressed state. ProgressErrorForeColor returns the same 212, 114, 114 as HoverRedColor.
        /// </summary>
        public Color HoverRedColor
        {
            get { return Color.FromArgb(212, 114, 114); }
        }


        public Color DownRedColor
        {
            get { return Color.FromArgb(176, 95, 95); }
        }

        /// <summary>
        /// Progress background 240, 242, 245 is near white; the normal fill is green 138, 212, 115
        /// and the error fill is the 212, 114, 114 red shared with HoverRedColor.
        /// </summary>
        public Color ProgressBackColor
        {
            get { return Color.FromArgb(240, 242, 245); }
        }

        public Color ProgressNormalForeColor
        {
            get { return Color.FromArgb(138, 212, 115); }
        }

        public Color ProgressErrorForeColor
        {
            get { return Color.FromArgb(212, 114, 114); }
        }

        /// <summary>
        /// 57, 155, 212 is used only for this title colour and matches no other blue in the table.
        /// </summary>
        public Color RegisterBenifitTitleColor
        {
            get { return Color.FromArgb(57, 155, 212); }
        }

        /// <summary>
        /// Unlike most image entries, the resource read here carries no _x2 suffix.
        /// </summary>
        public Image HeaderIcon
        {
            get { return ResourceCustom.logo48; }
        }

        /// <summary>
        /// From here on most buttons are given as a Normal, Hover and Down triple, each read from
        /// its own resource entry; the header minimise, maximise, restore, close, menu, options and
        /// language buttons each follow that triple.
        /// </summary>
        public Image HeaderMinBtnNormal
        {
            get { return ResourceCustom.min_normal_x2; }
        }

        public Image HeaderMinBtnHover
        {
            get { return ResourceCustom.min_hover_x2; }
        }

        public Image HeaderMinBtnDown
        {
            get { return ResourceCustom.min_down_x2; }
        }

        public Image HeaderMaxBtnNormal
        {
            get { return ResourceCustom.max_normal_x2; }
        }

        public Image HeaderMaxBtnHover
        {
            get { return ResourceCustom.max_hover_x2; }
        }

        public Image HeaderMaxBtnDown
        {
            get { return ResourceCustom.max_down_x2; }
        }

        /// <summary>
        /// Restore and maximise have separate triples, so a window control can switch between the
        /// two sets as the window changes state.
        /// </summary>
        public Image HeaderRestoreBtnNormal
        {
            get { return ResourceCustom.restore_normal_x2; }
        }

        public Image HeaderRestoreBtnHover
        {
            get { return ResourceCustom.restore_hover_x2; }
        }

        public Image HeaderRestoreBtnDown
        {
            get { return ResourceCustom.restore_down_x2; }
        }

        public Image HeaderCloseBtnNormal
        {
            get { return ResourceCustom.close_normal_x2; }
        }


        public Image HeaderCloseBtnHover
        {
            get { return ResourceCustom.close_hover_x2; }
        }

        public Image HeaderCloseBtnDown
        {
            get { return ResourceCustom.close_down_x2; }
        }

        public Image HeaderMenuBtnNormal
        {
            get { return ResourceCustom.menu_normal_x2; }
        }


        public Image HeaderMenuBtnHover
        {
            get { return ResourceCustom.menu_hover_x2; }
        }


        public Image HeaderMenuBtnDown
        {
            get { return ResourceCustom.menu_down_x2; }
        }


        public Image HeaderOptionsBtnNormal
        {
            get { return ResourceCustom.options_normal_x2; }
        }


        public Image HeaderOptionsBtnHover
        {
            get { return ResourceCustom.options_hover_x2; }
        }


        public Image HeaderOptionsBtnDown
        {
            get { return ResourceCustom.options_down_x2; }
        }


        public Image HeaderLangBtnNormal
        {
            get { return ResourceCustom.language_normal_x2; }
        }


        public Image HeaderLangBtnHover
        {
            get { return ResourceCustom.language_hover_x2; }
        }

        public Image HeaderLangBtnDown
        {
            get { return ResourceCustom.language_down_x2; }
        }

        /// <summary>
        /// The sizing grip is a single image with no hover or pressed variant.
        /// </summary>
        public Image SizingGrip
        {
            get { return ResourceCustom.sizing_x2; }
        }


        /// <summary>
        /// Seven numbered images follow, each read from its own musical*_x2 entry;
        /// MusicalBackground after them reads musical_bkg, which has no _x2 suffix.
        /// </summary>
        public Image Musical1
        {
            get { return ResourceCustom.musical1_x2; }
        }


        public Image Musical2
        {
            get { return ResourceCustom.musical2_x2; }
        }

        public Image Musical3
        {
            get { return ResourceCustom.musical3_x2; }
        }

        public Image Musical4
        {
            get { return ResourceCustom.musical4_x2; }
        }

        public Image Musical5
        {
            get { return ResourceCustom.musical5_x2; }
        }

        public Image Musical6
        {
            get { return ResourceCustom.musical6_x2; }
        }

        public Image Musical7
        {
            get { return ResourceCustom.musical7_x2; }
        }

        public Image MusicalBackground
        {
            get { return ResourceCustom.musical_bkg; }
        }

        /// <summary>
        /// Two separate images, Mike and MikeFlash, read from mike_x2 and mike_flash_x2;
        /// alternating between them is left to the caller.
        /// </summary>
        public Image Mike
        {
            get { return ResourceCustom.mike_x2; }
        }

        public Image MikeFlash
        {
            get { return ResourceCustom.mike_flash_x2; }
        }

        /// <summary>
        /// The left navigation entries come in Normal and Hover pairs only, with no Down image,
        /// unlike the header buttons above.
        /// </summary>
        public Image LeftRecorderNormal
        {
            get { return ResourceCustom.recorder_left_x2; }
        }

        public Image LeftRecorderHover
        {
            get { return ResourceCustom.recorder_left_hover_x2; }
        }

        public Image LeftLibraryNormal
        {
            get { return ResourceCustom.library_left_normal_x2; }
        }


        public Image LeftLibraryHover
        {
            get { return ResourceCustom.library_left_hover_x2; }
        }

        public Image LeftSearchNormal
        {
            get { return ResourceCustom.search_normal_x2; }
        }


        public Image LeftSearchHover
        {
            get { return ResourceCustom.search_hover_x2; }
        }

        public Image LeftDownloadNormal
        {
            get { return ResourceCustom.download_left_x2; }
        }


        public Image LeftDownloadHover
        {
            get { return ResourceCustom.download_left_hover_x2; }
        }

        public Image LeftRadioNormal
        {
            get { return ResourceCustom.radio_left_x2; }
        }


        public Image LeftRadioHover
        {
            get { return ResourceCustom.radio_left_hover_x2; }
        }

        /// <summary>
        /// CreatePlaylist has a single image, add_tab_x2, with no state variants.
        /// </summary>
        public Image CreatePlaylist
        {
            get { return ResourceCustom.add_tab_x2; }
        }


        /// <summary>
        /// The circle buttons each have a Normal, Hover and Down triple read from matching name,
        /// name_hover and name_down entries.
        /// </summary>
        public Image CircleTaskNormal
        {
            get { return ResourceCustom.task_x2; }
        }

        public Image CircleTaskHover
        {
            get { return ResourceCustom.task_hover_x2; }
        }

        public Image CircleTaskDown
        {
            get { return ResourceCustom.task_down_x2; }
        }

        public Image CircleAddLocalMusicNormal
        {
            get { return ResourceCustom.add_local_music_x2; }
        }


        public Image CircleAddLocalMusicHover
        {
            get { return ResourceCustom.add_local_music_hover_x2; }
        }


        public Image CircleAddLocalMusicDown
        {
            get { return ResourceCustom.add_local_music_down_x2; }
        }

        public Image CircleOpenFolderNormal
        {
            get { return ResourceCustom.openfold_x2; }
        }


        public Image CircleOpenFoldeHover
        {
            get { return ResourceCustom.openfold_hover_x2; }
        }


        public Image CircleOpenFoldeDown
        {
            get { return ResourceCustom.openfold_down_x2; }
        }


        public Image CircleIdentifyNormal
        {
            get { return ResourceCustom.identify_x2; }
        }


        public Image CircleIdentifyHover
        {
            get { return ResourceCustom.identify_hover_x2; }
        }


        public Image CircleIdentifyDown
        {
            get { return ResourceCustom.identify_down_x2; }
        }


        public Image CircleDeleteNormal
        {
            get { return ResourceCustom.delete_x2; }
        }


        public Image CircleDeleteHover
        {
            get { return ResourceCustom.delete_hover_x2; }
        }

        public Image CircleDeleteDown
        {
            get { return ResourceCustom.delete_down_x2; }
        }


        public Image CircleRemoveNormal
        {
            get { return ResourceCustom.remove_x2; }
        }


        public Image CircleRemoveHover
        {
            get { return ResourceCustom.remove_hover_x2; }
        }


        public Image CircleRemoveDown
        {
            get { return ResourceCustom.remove_down_x2; }
        }

        public Image CircleEditNameNormal
        {
            get { return ResourceCustom.edit_name_x2; }
        }


        public Image CircleEditNameHover
        {
            get { return ResourceCustom.edit_name_hover_x2; }
        }


        public Image CircleEditNameDown
        {
            get { return ResourceCustom.edit_name_down_x2; }
        }


        public Image CircleAddItunesNormal
        {
            get { return ResourceCustom.add_itunes_x2; }
        }


        public Image CircleAddItunesHover
        {
            get { return ResourceCustom.add_itunes_hover_x2; }
        }


        public Image CircleAddItunesDown
        {
            get { return ResourceCustom.add_itunes_down_x2; }
        }

        public Image CircleEditAudioNormal
        {
            get { return ResourceCustom.edit_x2; }
        }


        public Image CircleEditAudioHover
        {
            get { return ResourceCustom.edit_hover_x2; }
        }


        public Image CircleEditAudioDown
        {
            get { return ResourceCustom.edit_down_x2; }
        }

        public Image CircleConvertNormal
        {
            get { return ResourceCustom.convert_x2; }
        }


        public Image CircleConvertHover
        {
            get { return ResourceCustom.convert_hover_x2; }
        }


        public Image CircleConvertDown
        {
            get { return ResourceCustom.convert_down_x2; }
        }

        /// <summary>
        /// The circle play triple reads play_btn_x2, play_btn_hover_x2 and play_btn_down_x2, the
        /// same three entries as PlayButtonNormal, PlayButtonHover and PlayButtonDown further down.
        /// </summary>
        public Image CirclePlayNormal
        {
            get { return ResourceCustom.play_btn_x2; }
        }


        public Image CirclePlayHover
        {
            get { return ResourceCustom.play_btn_hover_x2; }
        }


        public Image CirclePlayDown
        {
            get { return ResourceCustom.play_btn_down_x2; }
        }

        public Image CircleSettingsNormal
        {
            get { return ResourceCustom.set_x2; }
        }


        public Image CircleSettingsHover
        {
            get { return ResourceCustom.set_hover_x2; }
        }


        public Image CircleSettingsDown
        {
            get { return ResourceCustom.set_down_x2; }
        }


        /// <summary>
        /// Left arrow Hover and Down both read left_arrow_blue_x2, so pressing looks the same as
        /// hovering. The right arrow uses three distinct images: grey for Normal, white for Hover
        /// and blue for Down.
        /// </summary>
        public Image LeftArrowNormal
        {
            get { return ResourceCustom.left_arrow_white_x2; }
        }


        public Image LeftArrowHover
        {
            get { return ResourceCustom.left_arrow_blue_x2; }
        }


        public Image LeftArrowDown
        {
            get { return ResourceCustom.left_arrow_blue_x2; }
        }

        public Image RightArrowNormal
        {
            get { return ResourceCustom.right_arrow_gray_x2; }
        }


        public Image RightArrowHover
        {
            get { return ResourceCustom.right_arrow_white_x2; }
        }


        public Image RightArrowDown
        {
            get { return ResourceCustom.right_arrow_blue_x2; }
        }

        /// <summary>
        /// The combo box arrow has only Normal (grey) and Hover (blue) images, with no Down image.
        /// </summary>
        public Image CboArrowNormal
        {
            get { return ResourceCustom.arrow_down_gray_x2; }
        }


        public Image CboArrowHover
        {
            get { return ResourceCustom.arrow_down_blue_x2; }
        }

        /// <summary>
        /// Three search tab images with no state variants.
        /// </summary>
        public Image SearchButton
        {
            get { return ResourceCustom.search_tab_search_x2; }
        }


        public Image TopAlbumsButton
        {
            get { return ResourceCustom.search_tab_star_x2; }
        }


        public Image TopSongsButton
        {
            get { return ResourceCustom.search_tab_good_x2; }
        }

        /// <summary>
        /// Download start Normal and On both read download_start_x2, and Hover and Down both read
        /// download_start_hover_x2, so the four states show only two looks.
        /// </summary>
        public Image DownloadStartNormal
        {
            get { return ResourceCustom.download_start_x2; }
        }


        public Image DownloadStartOn
        {
            get { return ResourceCustom.download_start_x2; }
        }


        public Image DownloadStartHover
        {
            get { return ResourceCustom.download_start_hover_x2; }
        }


        public Image DownloadStartDown
        {
            get { return ResourceCustom.download_start_hover_x2; }
        }

        /// <summary>
        /// Pause follows the same scheme as start: Normal and On share download_stop_x2, Hover and
        /// Down share download_stop_hover_x2.
        /// </summary>
        public Image DownloadPauseNormal
        {
            get { return ResourceCustom.download_stop_x2; }
        }


        public Image DownloadPauseOn
        {
            get { return ResourceCustom.download_stop_x2; }
        }

        public Image DownloadPauseHover
        {
            get { return ResourceCustom.download_stop_hover_x2; }
        }

        public Image DownloadPauseDown
        {
            get { return ResourceCustom.download_stop_hover_x2; }
        }

        /// <summary>
        /// Cancel, unlike start and pause, reads four distinct entries, one each for Normal, On,
        /// Hover and Down.
        /// </summary>
        public Image DownloadCancelNormal
        {
            get { return ResourceCustom.cancel_small_normal_x2; }
        }


        public Image DownloadCancelOn
        {
            get { return ResourceCustom.cancel_small_on_x2; }
        }


        public Image DownloadCancelHover
        {
            get { return ResourceCustom.cancel_small_hover_x2; }
        }


        public Image DownloadCancelDown
        {
            get { return ResourceCustom.cancel_small_down_x2; }
        }

        /// <summary>
        /// Play music and download music each read four distinct entries for their four states.
        /// </summary>
        public Image PlayMusicNormal
        {
            get { return ResourceCustom.play_music_normal_x2; }
        }


        public Image PlayMusicOn
        {
            get { return ResourceCustom.play_music_on_x2; }
        }

        public Image PlayMusicHover
        {
            get { return ResourceCustom.play_music_hover_x2; }
        }


        public Image PlayMusicDown
        {
            get { return ResourceCustom.play_music_down_x2; }
        }

        public Image DownloadMusicNormal
        {
            get { return ResourceCustom.download_music_normal_x2; }
        }


        public Image DownloadMusicOn
        {
            get { return ResourceCustom.download_music_on_x2; }
        }

        public Image DownloadMusicHover
        {
            get { return ResourceCustom.download_music_hover_x2; }
        }


        public Image DownloadMusicDown
        {
            get { return ResourceCustom.download_music_down_x2; }
        }

        /// <summary>
        /// SearchMusicOn reads search_music_normal_x2, the same entry as SearchMusicNormal, while
        /// Hover and Down have their own images.
        /// </summary>
        public Image SearchMusicNormal
        {
            get { return ResourceCustom.search_music_normal_x2; }
        }


        public Image SearchMusicOn
        {
            get { return ResourceCustom.search_music_normal_x2; }
        }

        public Image SearchMusicHover
        {
            get { return ResourceCustom.search_music_hover_x2; }
        }


        public Image SearchMusicDown
        {
            get { return ResourceCustom.search_music_down_x2; }
        }

        /// <summary>
        /// Download has distinct Normal and On images, but the wait and error pairs below each
        /// return one image for both Normal and On.
        /// </summary>
        public Image DownloadNormal
        {
            get { return ResourceCustom.download_normal_x2; }
        }


        public Image DownloadOn
        {
            get { return ResourceCustom.download_on_x2; }
        }


        /// <summary>
        /// wait_x2 is shared by many "in progress" properties: DownloadWait*, iTunesProcessing,
        /// ConvertConverting, AudioFileProcessing, ProcessWaiting and IdentifyWaiting.
        /// </summary>
        public Image DownloadWaitNormal
        {
            get { return ResourceCustom.wait_x2; }
        }


        public Image DownloadWaitOn
        {
            get { return ResourceCustom.wait_x2; }
        }

        /// <summary>
        /// error_x2 is likewise shared by DownloadError*, ErrorWarning, iTunesError, ConvertError,
        /// ProcessError and IdentifyFailed, so replacing that entry changes every error mark in the
        /// theme.
        /// </summary>
        public Image DownloadErrorNormal
        {
            get { return ResourceCustom.error_x2; }
        }


        public Image DownloadErrorOn
        {
            get { return ResourceCustom.error_x2; }
        }

        /// <summary>
        /// The music cover has only Normal and Hover; Hover reads music_cover_on_x2.
        /// </summary>
        public Image MusicCoverNormal
        {
            get { return ResourceCustom.music_cover_normal_x2; }
        }


        public Image MusicCoverHover
        {
            get { return ResourceCustom.music_cover_on_x2; }
        }

        /// <summary>
        /// Radio arrow, share, favourite and unfavourite each provide Normal, On, Hover and Down
        /// images.
        /// </summary>
        public Image RadioArrowNormal
        {
            get { return ResourceCustom.radio_arrow_normal_x2; }
        }


        public Image RadioArrowOn
        {
            get { return ResourceCustom.radio_arrow_on_x2; }
        }


        public Image RadioArrowHover
        {
            get { return ResourceCustom.radio_arrow_hover_x2; }
        }


        public Image RadioArrowDown
        {
            get { return ResourceCustom.radio_arrow_down_x2; }
        }

        public Image RadioShareNormal
        {
            get { return ResourceCustom.share_normal_x2; }
        }


        public Image RadioShareOn
        {
            get { return ResourceCustom.share_on_x2; }
        }


        public Image RadioShareHover
        {
            get { return ResourceCustom.share_hover_x2; }
        }


        public Image RadioShareDown
        {
            get { return ResourceCustom.share_down_x2; }
        }

        public Image RadioFavoriteNormal
        {
            get { return ResourceCustom.favorite_normal_x2; }
        }


        public Image RadioFavoriteOn
        {
            get { return ResourceCustom.favorite_on_x2; }
        }


        public Image RadioFavoriteHover
        {
            get { return ResourceCustom.favorite_hover_x2; }
        }


        public Image RadioFavoriteDown
        {
            get { return ResourceCustom.favorite_down_x2; }
        }

        /// <summary>
        /// RadioFavorited reads favorite_hover_x2, the same image as RadioFavoriteHover, so an item
        /// already marked as favourite looks like a hovered favourite button.
        /// </summary>
        public Image RadioFavorited
        {
            get { return ResourceCustom.favorite_hover_x2; }
        }


        /// <summary>
        /// The unfavourite states read the delete_small_* entries rather than any favourite image.
        /// </summary>
        public Image RadioUnfavoriteNormal
        {
            get { return ResourceCustom.delete_small_normal_x2; }
        }


        public Image RadioUnfavoriteOn
        {
            get { return ResourceCustom.delete_small_on_x2; }
        }

        public Image RadioUnfavoriteHover
        {
            get { return ResourceCustom.delete_small_hover_x2; }
        }


        public Image RadioUnfavoriteDown
        {
            get { return ResourceCustom.delete_small_down_x2; }
        }
        /// <summary>
        /// Back button triple: Normal, Hover and Down.
        /// </summary>
        public Image BackButtonNormal
        {
            get { return ResourceCustom.back_normal_x2; }
        }
        public Image BackButtonHover
        {
            get { return ResourceCustom.back_hover_x2; }
        }
        public Image BackButtonDown
        {
            get { return ResourceCustom.back_down_x2; }
        }

        public Image PlayButtonNormal
        {
            get { return ResourceCustom.play_btn_x2; }
        }


        public Image PlayButtonHover
        {
            get { return ResourceCustom.play_btn_hover_x2; }
        }


        public Image PlayButtonDown
        {
            get { return ResourceCustom.play_btn_down_x2; }
        }


        /// <summary>
        /// The record button triple reads the recorde_btn_* entries.
        /// </summary>
        public Image RecordButtonNormal
        {
            get { return ResourceCustom.recorde_btn_x2; }
        }


        public Image RecordButtonHover
        {
            get { return ResourceCustom.recorde_btn_hover_x2; }
        }


        public Image RecordButtonDown
        {
            get { return ResourceCustom.recorde_btn_down_x2; }
        }

        /// <summary>
        /// Default covers: the playing disk uses default_mp3_cover_x2 and the recording disk uses
        /// disc_bg_x2.
        /// </summary>
        public Image PlayingDiskCoverDefault
        {
            get { return ResourceCustom.default_mp3_cover_x2; }
        }

        public Image RecordingDiskCoverDefault
        {
            get { return ResourceCustom.disc_bg_x2; }
        }

        /// <summary>
        /// schaduler_x2 is also returned by EditorPlayTime, and schaduler_hover_x2 is also returned
        /// by iTunesWaiting and ConvertWaiting.
        /// </summary>
        public Image SchedulerNormal
        {
            get { return ResourceCustom.schaduler_x2; }
        }


        public Image SchedulerHover
        {
            get { return ResourceCustom.schaduler_hover_x2; }
        }


        public Image SchedulerDown
        {
            get { return ResourceCustom.schaduler_down_x2; }
        }

        /// <summary>
        /// Play, record, pause, resume, stop and next each give a Normal, Hover and Down triple
        /// from matching name, name_hover and name_down entries.
        /// </summary>
        public Image PlayNormal
        {
            get { return ResourceCustom.play_x2; }
        }


        public Image PlayHover
        {
            get { return ResourceCustom.play_hover_x2; }
        }


        public Image PlayDown
        {
            get { return ResourceCustom.play_down_x2; }
        }


        public Image RecordNormal
        {
            get { return ResourceCustom.recorder_x2; }
        }


        public Image RecordHover
        {
            get { return ResourceCustom.recorder_hover_x2; }
        }


        public Image RecordDown
        {
            get { return ResourceCustom.recorder_down_x2; }
        }

        public Image PauseNormal
        {
            get { return ResourceCustom.pause_x2; }
        }


        public Image PauseHover
        {
            get { return ResourceCustom.pause_hover_x2; }
        }


        public Image PauseDown
        {
            get { return ResourceCustom.pause_down_x2; }
        }

        public Image ResumeNormal
        {
            get { return ResourceCustom.resume_x2; }
        }


        public Image ResumeHover
        {
            get { return ResourceCustom.resume_hover_x2; }
        }


        public Image ResumeDown
        {
            get { return ResourceCustom.resume_down_x2; }
        }

        public Image StopNormal
        {
            get { return ResourceCustom.stop_x2; }
        }


        public Image StopHover
        {
            get { return ResourceCustom.stop_hover_x2; }
        }


        public Image StopDown
        {
            get { return ResourceCustom.stop_down_x2; }
        }

        public Image NextNormal
        {
            get { return ResourceCustom.next_x2; }
        }


        public Image NextHover
        {
            get { return ResourceCustom.next_hover_x2; }
        }


        public Image NextDown
        {
            get { return ResourceCustom.next_down_x2; }
        }
        /// <summary>
        /// PlayerBackground reads player_bg, which has no _x2 suffix.
        /// </summary>
        public Image PlayerBackground
        {
            get { return ResourceCustom.player_bg; }
        }

        /// <summary>
        /// Player play and stop are triples; the previous and next buttons below add a fourth,
        /// Disable, image.
        /// </summary>
        public Image PlayerPlayNormal
        {
            get { return ResourceCustom.player_play_normal_x2; }
        }


        public Image PlayerPlayHover
        {
            get { return ResourceCustom.player_play_hover_x2; }
        }


        public Image PlayerPlayDown
        {
            get { return ResourceCustom.player_play_down_x2; }
        }

        public Image PlayerStopNormal
        {
            get { return ResourceCustom.player_stop_normal_x2; }
        }


        public Image PlayerStopHover
        {
            get { return ResourceCustom.player_stop_hover_x2; }
        }


        public Image PlayerStopDown
        {
            get { return ResourceCustom.player_stop_down_x2; }
        }

        /// <summary>
        /// PlayerLast* reads the player_pre_* entries; its Disable image, like PlayerNextDisable,
        /// gives the caller a look for when there is no previous or next track to move to.
        /// </summary>
        public Image PlayerLastNormal
        {
            get { return ResourceCustom.player_pre_normal_x2; }
        }


        public Image PlayerLastHover
        {
            get { return ResourceCustom.player_pre_hover_x2; }
        }


        public Image PlayerLastDown
        {
            get { return ResourceCustom.player_pre_down_x2; }
        }


        public Image PlayerLastDisable
        {
            get { return ResourceCustom.player_pre_disable_x2; }
        }

        public Image PlayerNextNormal
        {
            get { return ResourceCustom.player_next_normal_x2; }
        }


        public Image PlayerNextHover
        {
            get { return ResourceCustom.player_next_hover_x2; }
        }


        public Image PlayerNextDown
        {
            get { return ResourceCustom.player_next_down_x2; }
        }


        public Image PlayerNextDisable
        {
            get { return ResourceCustom.player_next_disable_x2; }
        }

        /// <summary>
        /// The favourite triple reads the click_favorit_* entries.
        /// </summary>
        public Image PlayerFavoriteNormal
        {
            get { return ResourceCustom.click_favorit_normal_x2; }
        }


        public Image PlayerFavoriteHover
        {
            get { return ResourceCustom.click_favorit_hover_x2; }
        }


        public Image PlayerFavoriteDown
        {
            get { return ResourceCustom.click_favorit_down_x2; }
        }

        /// <summary>
        /// Volume and muted are separate triples, so a single button can show either set depending
        /// on whether sound is muted.
        /// </summary>
        public Image PlayerVolumeNormal
        {
            get { return ResourceCustom.sound_normal_normal_x2; }
        }


        public Image PlayerVolumeHover
        {
            get { return ResourceCustom.sound_hover_x2; }
        }


        public Image PlayerVolumeDown
        {
            get { return ResourceCustom.sound_down_x2; }
        }


        public Image PlayerMutedNormal
        {
            get { return ResourceCustom.soud_no_normal_x2; }
        }


        public Image PlayerMutedHover
        {
            get { return ResourceCustom.soud_no_hover_x2; }
        }


        public Image PlayerMutedDown
        {
            get { return ResourceCustom.soud_no_down_x2; }
        }

        /// <summary>
        /// Single background images for the time display and the volume bar.
        /// </summary>
        public Image PlayerTimeBackground
        {
            get { return ResourceCustom.time_bg_x2; }
        }

        public Image PlayerVolumeBackground
        {
            get { return ResourceCustom.sound_controlbar_bg_x2; }
        }

        /// <summary>
        /// For both the mute and unmute volume bar buttons, Down reads the same entry as Hover, so
        /// each shows only two looks across three states.
        /// </summary>
        public Image PlayerVolumeMuteNormal
        {
            get { return ResourceCustom.soundmute_bar_normal_x2; }
        }


        public Image PlayerVolumeMuteHover
        {
            get { return ResourceCustom.soundmute_bar_hover_x2; }
        }


        public Image PlayerVolumeMuteDown
        {
            get { return ResourceCustom.soundmute_bar_hover_x2; }
        }

        public Image PlayerVolumeUnmuteNormal
        {
            get { return ResourceCustom.soundunmute_bar_normal_x2; }
        }


        public Image PlayerVolumeUnmuteHover
        {
            get { return ResourceCustom.soundunmute_bar_hover_x2; }
        }


        public Image PlayerVolumeUnmuteDown
        {
            get { return ResourceCustom.soundunmute_bar_hover_x2; }
        }

        /// <summary>
        /// Single disc cover image shown with the play state of the recorder.
        /// </summary>
        public Image RecorderDiscCoverPlay
        {
            get { return ResourceCustom.recorder_disc_cover_play_x2; }
        }

        public Image ErrorWarning
        {
            get { return ResourceCustom.error_x2; }
        }

        /// <summary>
        /// The iTunes status set maps Waiting to schaduler_hover_x2, Processing to wait_x2,
        /// Finished to itunes_ok_x2 and Error to error_x2.
        /// </summary>
        public Image iTunesLogo
        {
            get { return ResourceCustom.itunes_logo_x2; }
        }

        public Image iTunesWaiting
        {
            get { return ResourceCustom.schaduler_hover_x2; }
        }

        public Image iTunesProcessing
        {
            get { return ResourceCustom.wait_x2; }
        }

        public Image iTunesFinished
        {
            get { return ResourceCustom.itunes_ok_x2; }
        }

        public Image iTunesError
        {
            get { return ResourceCustom.error_x2; }
        }

        /// <summary>
        /// The Convert status set returns exactly the same four images as the iTunes set above,
        /// state for state, so the two lists show matching status marks.
        /// </summary>
        public Image ConvertWaiting
        {
            get { return ResourceCustom.schaduler_hover_x2; }
        }

        public Image ConvertConverting
        {
            get { return ResourceCustom.wait_x2; }
        }

        public Image ConvertFinished
        {
            get { return ResourceCustom.itunes_ok_x2; }
        }

        public Image ConvertError
        {
            get { return ResourceCustom.error_x2; }
        }

        /// <summary>
        /// AudioFileProcessing shares wait_x2 with the other progress marks; AudioExported and
        /// CheckHook read their own entries.
        /// </summary>
        public Image AudioFileProcessing
        {
            get { return ResourceCustom.wait_x2; }
        }

        public Image AudioExported
        {
            get { return ResourceCustom.audio_exported_x2; }
        }

        public Image CheckHook
        {
            get { return ResourceCustom.check_hook_x2; }
        }

        /// <summary>
        /// Menu items from here on come as Normal and Hover pairs only, with no Down image.
        /// </summary>
        public Image AudioConvertorNormal
        {
            get { return ResourceCustom.audio_covertor_x2; }
        }


        public Image AudioConvertorHover
        {
            get { return ResourceCustom.audio_covertor_hover_x2; }
        }

        public Image AudioEditorNormal
        {
            get { return ResourceCustom.audio_edit_x2; }
        }


        public Image AudioEditorHover
        {
            get { return ResourceCustom.audio_edit_hover_x2; }
        }

        public Image ToiTunesNormal
        {
            get { return ResourceCustom.to_itunes_x2; }
        }


        public Image ToiTunesHover
        {
            get { return ResourceCustom.to_itunes_hover_x2; }
        }

        public Image VideoToMP3Normal
        {
            get { return ResourceCustom.videotomusic_x2; }
        }


        public Image VideoToMP3Hover
        {
            get { return ResourceCustom.videotomusic_hover_x2; }
        }


        public Image TaskNormal
        {
            get { return ResourceCustom.menu_task_normal_x2; }
        }


        public Image TaskHover
        {
            get { return ResourceCustom.menu_task_hover_x2; }
        }

        public Image OptionNormal
        {
            get { return ResourceCustom.option_x2; }
        }


        public Image OptionHover
        {
            get { return ResourceCustom.option_hover_x2; }
        }


        /// <summary>
        /// AboutLogo is a single image with no states.
        /// </summary>
        public Image AboutLogo
        {
            get { return ResourceCustom.about_logo_x2; }
        }

        public Image SupportNormal
        {
            get { return ResourceCustom.support_x2; }
        }


        public Image SupportHover
        {
            get { return ResourceCustom.support_hover_x2; }
        }

        public Image CheckUpdateNormal
        {
            get { return ResourceCustom.check_update_x2; }
        }


        public Image CheckUpdateHover
        {
            get { return ResourceCustom.check_update_hover_x2; }
        }

        public Image RegisterNormal
        {
            get { return ResourceCustom.register_x2; }
        }


        public Image RegisterHover
        {
            get { return ResourceCustom.register_hover_x2; }
        }


        public Image ViewLogsNormal
        {
            get { return ResourceCustom.view_logs_x2; }
        }


        public Image ViewLogsHover
        {
            get { return ResourceCustom.view_logs_hover_x2; }
        }


        public Image AboutNormal
        {
            get { return ResourceCustom.about_x2; }
        }


        public Image AboutHover
        {
            get { return ResourceCustom.about_hover_x2; }
        }

        /// <summary>
        /// Clear, move up and move down for the convert list are Normal and Hover pairs.
        /// </summary>
        public Image ClearConvertNormal
        {
            get { return ResourceCustom.clear_convert_x2; }
        }


        public Image ClearConvertHover
        {
            get { return ResourceCustom.clear_convert_hover_x2; }
        }

        public Image MoveUpConvertNormal
        {
            get { return ResourceCustom.moveup_convert_x2; }
        }


        public Image MoveUpConvertHover
        {
            get { return ResourceCustom.moveup_convert_hover_x2; }
        }

        public Image MoveDownConvertNormal
        {
            get { return ResourceCustom.movedown_convert_x2; }
        }


        public Image MoveDownConvertHover
        {
            get { return ResourceCustom.movedown_convert_hover_x2; }
        }

        /// <summary>
        /// The select folder button has a full triple; its Down property is spelled
        /// SetlectFolderBtnDown and is used as it stands.
        /// </summary>
        public Image SelectFolderBtnNormal
        {
            get { return ResourceCustom.select_btn_x2; }
        }


        public Image SelectFolderBtnHover
        {
            get { return ResourceCustom.select_btn_hover_x2; }
        }


        public Image SetlectFolderBtnDown
        {
            get { return ResourceCustom.select_btn_down_x2; }
        }

        /// <summary>
        /// The open folder button triple reads the openfolder_btn_* entries.
        /// </summary>
        public Image OpenFolderBtnNormal
        {
            get { return ResourceCustom.openfolder_btn_x2; }
        }


        public Image OpenFolderBtnHover
        {
            get { return ResourceCustom.openfolder_btn_hover_x2; }
        }


        public Image OpenFolderBtnDown
        {
            get { return ResourceCustom.openfolder_btn_down_x2; }
        }

        /// <summary>
        /// The iTunes add, remove, start and close buttons are Normal and Hover pairs.
        /// </summary>
        public Image AddItunesNormal
        {
            get { return ResourceCustom.add_ituns_normal_x2; }
        }


        public Image AddItunesHover
        {
            get { return ResourceCustom.add_ituns_hover_x2; }
        }

        public Image RemoveiTunesNormal
        {
            get { return ResourceCustom.remove_ituns_x2; }
        }


        public Image RemoveiTunesHover
        {
            get { return ResourceCustom.remove_ituns_hover_x2; }
        }

        public Image StartiItunesNormal
        {
            get { return ResourceCustom.start_ituns_normal_x2; }
        }


        public Image StartiItunesHover
        {
            get { return ResourceCustom.start_ituns_hover_x2; }
        }

        public Image CloseiTunesNormal
        {
            get { return ResourceCustom.close_ituns_x2; }
        }


        public Image CloseiTunesHover
        {
            get { return ResourceCustom.close_ituns_hover_x2; }
        }

        /// <summary>
        /// Process status marks: Done reads done_x2, while Waiting and Error reuse the shared
        /// wait_x2 and error_x2.
        /// </summary>
        public Image ProcessDone
        {
            get { return ResourceCustom.done_x2; }
        }


        public Image ProcessWaiting
        {
            get { return ResourceCustom.wait_x2; }
        }


        public Image ProcessError
        {
            get { return ResourceCustom.error_x2; }
        }

        /// <summary>
        /// Four message box images, one per kind: error, question, warning and information.
        /// </summary>
        public Image MessageBoxError
        {
            get { return ResourceCustom.msgbox_error_x2; }
        }


        public Image MessageBoxQuestion
        {
            get { return ResourceCustom.msgbox_question_x2; }
        }


        public Image MessageBoxWarn
        {
            get { return ResourceCustom.msgbox_warn_x2; }
        }


        public Image MessageBoxInfo
        {
            get { return ResourceCustom.msgbox_info_x2; }
        }


        /// <summary>
        /// Invalid and Tick are single images with no state variants.
        /// </summary>
        public Image Invalid
        {
            get { return ResourceCustom.invalid_x2; }
        }

        public Image Tick
        {
            get { return ResourceCustom.tick_x2; }
        }
        /// <summary>
        /// These three read Properties.Resources, written with its full name, rather than
        /// ResourceCustom, so they come from a different resource class than most images here.
        /// </summary>
        public Image TrialReminderIcon
        {
            get { return Properties.Resources.alert_x2; }
        }


        public Image RegisterIcon
        {
            get { return Properties.Resources._lock_x2; }
        }


        public Image RegisterAward
        {
            get { return Properties.Resources.award_x2; }
        }
        /// <summary>
        /// The editor images are read from ResourceEditor; these first six are single images with
        /// no states.
        /// </summary>
        public Image EditorLoadFile
        {
            get { return ResourceEditor.load_file_editor_x2; }
        }

        public Image EditorFile
        {
            get { return ResourceEditor.file_editor_x2; }
        }
        public Image EditorEdit
        {
            get { return ResourceEditor.edit_editor_x2; }
        }

        public Image EditorTool
        {
            get { return ResourceEditor.tool_editor_x2; }
        }
        public Image EditorZoom
        {
            get { return ResourceEditor.zoom_editor_x2; }
        }
        public Image EditorHelp
        {
            get { return ResourceEditor.help_editor_x2; }
        }

        /// <summary>
        /// Zoom in and zoom out are full Normal, Hover and Down triples.
        /// </summary>
        public Image EditorZoomInNormal
        {
            get { return ResourceEditor.zoomin_normal_x2; }
        }


        public Image EditorZoomInHover
        {
            get { return ResourceEditor.zoomin_hover_x2; }
        }


        public Image EditorZoomInDown
        {
            get { return ResourceEditor.zoomin_down_x2; }
        }
        public Image EditorZoomOutNormal
        {
            get { return ResourceEditor.zoomout_normal_x2; }
        }


        public Image EditorZoomOutHover
        {
            get { return ResourceEditor.zoomout_hover_x2; }
        }


        public Image EditorZoomOutDown
        {
            get { return ResourceEditor.zoomout_down_x2; }
        }
        /// <summary>
        /// EditorPlayTime is the only Editor property that reads ResourceCustom; it returns
        /// schaduler_x2, the same image as SchedulerNormal.
        /// </summary>
        public Image EditorPlayTime
        {
            get { return ResourceCustom.schaduler_x2; }
        }

        /// <summary>
        /// Play all and play selection each have four states, adding a Disabled image to the usual
        /// triple.
        /// </summary>
        public Image EditorPlayAllNormal
        {
            get { return ResourceEditor.play_editor_normal_x2; }
        }


        public Image EditorPlayAllHover
        {
            get { return ResourceEditor.play_editor_hover_x2; }
        }


        public Image EditorPlayAllDown
        {
            get { return ResourceEditor.play_editor_down_x2; }
        }


        public Image EditorPlayAllDisabled
        {
            get { return ResourceEditor.play_editor_disable_x2; }
        }
        public Image EditorPlaySelNormal
        {
            get { return ResourceEditor.playselect_editor_normal_x2; }
        }


        public Image EditorPlaySelHover
        {
            get { return ResourceEditor.playselect_editor_hover_x2; }
        }


        public Image EditorPlaySelDown
        {
            get { return ResourceEditor.playselect_editor_down_x2; }
        }


        public Image EditorPlaySelDisabled
        {
            get { return ResourceEditor.playselect_editor_disable_x2; }
        }

        /// <summary>
        /// Pause has only the three usual states, while stop below adds Disabled like the play
        /// buttons.
        /// </summary>
        public Image EditorPauseNormal
        {
            get { return ResourceEditor.pause_editor_normal_x2; }
        }


        public Image EditorPauseHover
        {
            get { return ResourceEditor.pause_editor_hover_x2; }
        }


        public Image EditorPauseDown
        {
            get { return ResourceEditor.pause_editor_down_x2; }
        }
        public Image EditorStopNormal
        {
            get { return ResourceEditor.stop_editor_normal_x2; }
        }


        public Image EditorStopHover
        {
            get { return ResourceEditor.stop_editor_hover_x2; }
        }


        public Image EditorStopDown
        {
            get { return ResourceEditor.stop_editor_down_x2; }
        }


        public Image EditorStopDisabled
        {
            get { return ResourceEditor.stop_editor_disable_x2; }
        }

        /// <summary>
        /// Export has Normal, Hover and Disabled but no Down image.
        /// </summary>
        public Image EditorExportNormal
        {
            get { return ResourceEditor.export_editor_normal_x2; }
        }


        public Image EditorExportHover
        {
            get { return ResourceEditor.export_editor_hover_x2; }
        }


        public Image EditorExportDisabled
        {
            get { return ResourceEditor.export_editor_disable_x2; }
        }

        /// <summary>
        /// The editor cancel pair reads the concel_editor_* entries.
        /// </summary>
        public Image EditorCancelNormal
        {
            get { return ResourceEditor.concel_editor_normal_x2; }
        }


        public Image EditorCancelHover
        {
            get { return ResourceEditor.concel_editor_hover_x2; }
        }


        /// <summary>
        /// The load file pair reads load_file_normal_x2 and load_file_hover_x2, the same entries
        /// later returned by EditorInsertSilenceNormal and EditorInsertSilenceSelHover.
        /// </summary>
        public Image EditorLoadFileNormal
        {
            get { return ResourceEditor.load_file_normal_x2; }
        }


        public Image EditorLoadFileHover
        {
            get { return ResourceEditor.load_file_hover_x2; }
        }

        public Image EditorSaveAsNormal
        {
            get { return ResourceEditor.saveas_normal_x2; }
        }


        public Image EditorSaveAsHover
        {
            get { return ResourceEditor.saveas_hover_x2; }
        }


        public Image EditorCloseNormal
        {
            get { return ResourceEditor.close_normal_x2; }
        }


        public Image EditorCloseHover
        {
            get { return ResourceEditor.close_hover_x2; }
        }

        /// <summary>
        /// The editor edit menu commands below each have Normal and Hover images only.
        /// </summary>
        public Image EditorCutNormal
        {
            get { return ResourceEditor.cut_normal_x2; }
        }


        public Image EditorCutHover
        {
            get { return ResourceEditor.cut_hover_x2; }
        }


        public Image EditorCopyNormal
        {
            get { return ResourceEditor.copy_normal_x2; }
        }


        public Image EditorCopyHover
        {
            get { return ResourceEditor.copy_hover_x2; }
        }


        public Image EditorPasteAppendNormal
        {
            get { return ResourceEditor.pasteappend_normal_x2; }
        }


        public Image EditorPasteAppendHover
        {
            get { return ResourceEditor.pasteappend_hover_x2; }
        }


        public Image EditorPasteInsertNormal
        {
            get { return ResourceEditor.pasteinsert_normal_x2; }
        }


        public Image EditorPasteInsertHover
        {
            get { return ResourceEditor.pasteinsert_hover_x2; }
        }


        public Image EditorPasteMixNormal
        {
            get { return ResourceEditor.pastemix_normal_x2; }
        }


        public Image EditorPasteMixHover
        {
            get { return ResourceEditor.pastemix_hover_x2; }
        }


        public Image EditorDeleteSelNormal
        {
            get { return ResourceEditor.deleteselection_normal_x2; }
        }


        public Image EditorDeleteSelHover
        {
            get { return ResourceEditor.deleteselection_hover_x2; }
        }


        public Image EditorReduceToSelNormal
        {
            get { return ResourceEditor.reducetoselection_normal_x2; }
        }


        public Image EditorReduceToSelHover
        {
            get { return ResourceEditor.reducetoselection_hover_x2; }
        }

        public Image EditorSelectAllNormal
        {
            get { return ResourceEditor.selectall_normal_x2; }
        }


        public Image EditorSelectAllHover
        {
            get { return ResourceEditor.selectall_hover_x2; }
        }


        public Image EditorInvertSelNormal
        {
            get { return ResourceEditor.invertselection_normal_x2; }
        }


        public Image EditorInvertSelHover
        {
            get { return ResourceEditor.invertselection_hover_x2; }
        }


        /// <summary>
        /// Reads the same two load_file_* entries as EditorLoadFileNormal and EditorLoadFileHover,
        /// so changing either resource changes both menu items.
        /// </summary>
        public Image EditorInsertSilenceNormal
        {
            get { return ResourceEditor.load_file_normal_x2; }
        }


        public Image EditorInsertSilenceSelHover
        {
            get { return ResourceEditor.load_file_hover_x2; }
        }


        /// <summary>
        /// Append, insert, mix and overwrite from a sound file each have their own Normal and Hover
        /// pair.
        /// </summary>
        public Image EditorAppendSoundNormal
        {
            get { return ResourceEditor.appendsoundfile_normal_x2; }
        }


        public Image EditorAppendSoundHover
        {
            get { return ResourceEditor.appendsoundfile_hover_x2; }
        }


        public Image EditorInsertSoundNormal
        {
            get { return ResourceEditor.insertsoundfile_normal_x2; }
        }


        public Image EditorInsertSoundHover
        {
            get { return ResourceEditor.insertsoundfile_hover_x2; }
        }


        public Image EditorMixSoundNormal
        {
            get { return ResourceEditor.mixsoundfile_normal_x2; }
        }


        public Image EditorMixSoundHover
        {
            get { return ResourceEditor.mixsoundfile_hover_x2; }
        }


        public Image EditorOverwriteSoundNormal
        {
            get { return ResourceEditor.overwritewithsoundfile_normal_x2; }
        }


        public Image EditorOverwriteSoundHover
        {
            get { return ResourceEditor.overwritewithsoundfile_hover_x2; }
        }


        /// <summary>
        /// The zoom to selection pair reads the zooltoselection_* entries as they are named.
        /// </summary>
        public Image EditorZoomToSelectionNormal
        {
            get { return ResourceEditor.zooltoselection_normal_x2; }
        }


        public Image EditorZoomToSelectionHover
        {
            get { return ResourceEditor.zooltoselection_hover_x2; }
        }


        public Image EditorZoomToFullWaveNormal
        {
            get { return ResourceEditor.zoomtofullwave_normal_x2; }
        }


        public Image EditorZoomToFullWaveHover
        {
            get { return ResourceEditor.zoomtofullwave_hover_x2; }
        }


        public Image EditorHowToUseNormal
        {
            get { return ResourceEditor.howtouse_normal_x2; }
        }


        public Image EditorHowToUseHover
        {
            get { return ResourceEditor.howtouse_hover_x2; }
        }

        /// <summary>
        /// The property is named Logo18 but reads logo36, and like HeaderIcon's logo48 it has no
        /// _x2 suffix.
        /// </summary>
        public Image Logo18
        {
            get { return ResourceCustom.logo36; }
        }

        /// <summary>
        /// Context menu items come as Normal and Hover pairs, mostly read from the right_* entries
        /// of ResourceCustom.
        /// </summary>
        public Image ContentMenuAddToiTunesNormal
        {
            get { return ResourceCustom.right_addtoituns_normal_x2; }
        }


        public Image ContentMenuAddToiTunesHover
        {
            get { return ResourceCustom.right_addtoituns_hover_x2; }
        }

        public Image ContentMenuConvertNormal
        {
            get { return ResourceCustom.right_convert_normal_x2; }
        }


        public Image ContentMenuConvertHover
        {
            get { return ResourceCustom.right_convert_hover_x2; }
        }

        public Image ContentMenuDeleteNormal
        {
            get { return ResourceCustom.right_delete_normal_x2; }
        }


        public Image ContentMenuDeleteHover
        {
            get { return ResourceCustom.right_delete_hover_x2; }
        }

        public Image ContentMenuEditNormal
        {
            get { return ResourceCustom.right_edit_normal_x2; }
        }


        public Image ContentMenuEditHover
        {
            get { return ResourceCustom.right_edit_hover_x2; }
        }

        public Image ContentMenuEditNameNormal
        {
            get { return ResourceCustom.right_editname_normal_x2; }
        }


        public Image ContentMenuEditNameHover
        {
            get { return ResourceCustom.right_editname_hover_x2; }
        }

        public Image ContentMenuIdentifyNormal
        {
            get { return ResourceCustom.right_identify_normal_x2; }
        }


        public Image ContentMenuIdentifyHover
        {
            get { return ResourceCustom.right_identify_hover_x2; }
        }

        public Image ContentMenuOpenFolderNormal
        {
            get { return ResourceCustom.right_openfolder_normal_x2; }
        }


        public Image ContentMenuOpenFolderHover
        {
            get { return ResourceCustom.right_openfolder_hover_x2; }
        }

        public Image ContentMenuPlayNormal
        {
            get { return ResourceCustom.right_play_normal_x2; }
        }


        public Image ContentMenuPlayHover
        {
            get { return ResourceCustom.right_play_hover_x2; }
        }

        public Image ContentMenuRemoveNormal
        {
            get { return ResourceCustom.right_remove_normal_x2; }
        }


        public Image ContentMenuRemoveHover
        {
            get { return ResourceCustom.right_remove_hover_x2; }
        }

        /// <summary>
        /// Select all in the context menu reads ResourceEditor's selectall entries, the same images
        /// as EditorSelectAllNormal and EditorSelectAllHover.
        /// </summary>
        public Image ContentMenuSelectAllNormal
        {
            get { return ResourceEditor.selectall_normal_x2; }
        }


        public Image ContentMenuSelectAllHover
        {
            get { return ResourceEditor.selectall_hover_x2; }
        }

        public Image ContentMenuAddLocalMusicNormal
        {
            get { return ResourceCustom.right_addlocalmusic_x2; }
        }


        public Image ContentMenuAddLocalMusicHover
        {
            get { return ResourceCustom.right_addlocalmusic_hover_x2; }
        }

        public Image ContentMenuAddToDownloadNormal
        {
            get { return ResourceCustom.right_addtodownload_x2; }
        }


        public Image ContentMenuAddToDownloadHover
        {
            get { return ResourceCustom.right_addtodownload_hover_x2; }
        }

        public Image ContentMenuAddToFavoriteNormal
        {
            get { return ResourceCustom.right_addtofavorit_x2; }
        }


        public Image ContentMenuAddToFavoriteHover
        {
            get { return ResourceCustom.right_addtofavorit_hover_x2; }
        }

        public Image ContentMenuStartNormal
        {
            get { return ResourceCustom.right_start_x2; }
        }


        public Image ContentMenuStartHover
        {
            get { return ResourceCustom.right_start_hover_x2; }
        }

        public Image ContentMenuStopNormal
        {
            get { return ResourceCustom.right_stop_x2; }
        }


        public Image ContentMenuStopHover
        {
            get { return ResourceCustom.right_stop_hover_x2; }
        }

        public Image ContentMenuRecordNormal
        {
            get { return ResourceCustom.right_recorder_x2; }
        }


        public Image ContentMenuRecordHover
        {
            get { return ResourceCustom.right_recorder_hover_x2; }
        }

        /// <summary>
        /// The index play and stop buttons are full triples.
        /// </summary>
        public Image PlayMusicIndexNormal
        {
            get { return ResourceCustom.play_music_index_normal_x2; }
        }


        public Image PlayMusicIndexHover
        {
            get { return ResourceCustom.play_music_index_hover_x2; }
        }


        public Image PlayMusicIndexDown
        {
            get { return ResourceCustom.play_music_index_down_x2; }
        }

        public Image StopMusicIndexNormal
        {
            get { return ResourceCustom.stop_music_index_normal_x2; }
        }


        public Image StopMusicIndexHover
        {
            get { return ResourceCustom.stop_music_index_hover_x2; }
        }


        public Image StopMusicIndexDown
        {
            get { return ResourceCustom.stop_music_index_down_x2; }
        }

        /// <summary>
        /// Single images for stopping and deleting a task item.
        /// </summary>
        public Image TaskItemStop
        {
            get { return ResourceCustom.task_item_stop_x2; }
        }


        public Image TaskItemDelete
        {
            get { return ResourceCustom.task_item_delete_x2; }
        }

        public Image VideoConvertMusic
        {
            get { return ResourceCustom.video_convert_music_x2; }
        }

        /// <summary>
        /// Identify status: Identifying reads download_origi_x2, Succeed reads itunes_ok_x2, Failed
        /// reads error_x2 and Waiting reads wait_x2. Only the first differs from the iTunes and
        /// Convert status sets.
        /// </summary>
        public Image IdentifyIdenfying
        {
            get { return ResourceCustom.download_origi_x2; }
        }


        public Image IdentifySucceed
        {
            get { return ResourceCustom.itunes_ok_x2; }
        }


        public Image IdentifyFailed
        {
            get { return ResourceCustom.error_x2; }
        }


        public Image IdentifyWaiting
        {
            get { return ResourceCustom.wait_x2; }
        }

        /// <summary>
        /// ID3 menu items are Normal and Hover pairs; the ID3 image add and clear buttons below are
        /// full triples.
        /// </summary>
        public Image MenuID3EditorNormal
        {
            get { return ResourceCustom.id3edit_x2; }
        }


        public Image MenuID3EditorHover
        {
            get { return ResourceCustom.id3edit_hover_x2; }
        }


        public Image MenuID3IdentifyNormal
        {
            get { return ResourceCustom.id3_x2; }
        }


        public Image MenuID3IdentifyHover
        {
            get { return ResourceCustom.id3_hover_x2; }
        }

        public Image ID3ImageAddNormal
        {
            get { return ResourceCustom.id3_add_x2; }
        }


        public Image ID3ImageAddHover
        {
            get { return ResourceCustom.id3_add_hover_x2; }
        }


        public Image ID3ImageAddDown
        {
            get { return ResourceCustom.id3_add_down_x2; }
        }

        public Image ID3ImageClearNormal
        {
            get { return ResourceCustom.id3_clear_x2; }
        }


        public Image ID3ImageClearHover
        {
            get { return ResourceCustom.id3_clear_hover_x2; }
        }


        public Image ID3ImageClearDown
        {
            get { return ResourceCustom.id3_clear_down_x2; }
        }

        public Image LeftAudioToTextNormal
        {
            get { return ResourceCustom.audiototext_left_normal_x2; }
        }

        public Image LeftAudioToTextHover
        {
            get { return ResourceCustom.audiototext_left_hover_x2; }
        }

        public Image LeftTextToAudioNormal
        {
            get { return ResourceCustom.texttoaudio_left_normal_x2; }
        }

        public Image LeftTextToAudioHover
        {
            get { return ResourceCustom.texttoaudio_left_hover_x2; }
        }

        public Image MenuCDBurnerNormal
        {
            get { return ResourceCustom.cdburner_x2; }
        }

        public Image MenuCDBurnerHover
        {
            get { return ResourceCustom.cdburner_hover_x2; }
        }

        public Image MenuCDRipperNormal
        {
            get { return ResourceCustom.cdripper_x2; }
        }

        public Image MenuCDRipperHover
        {
            get { return ResourceCustom.cdripper_hover_x2; }
        }

        public Image UserGuideNormal
        {
            get { return ResourceCustom.user_guide_x2; }
        }

        public Image UserGuideHover
        {
            get { return ResourceCustom.user_guide_hover_x2; }
        }

        public Image ForumNormal
        {
            get { return ResourceCustom.forum_x2; }
        }

        public Image ForumHover
        {
            get { return ResourceCustom.forum_hover_x2; }
        }

        public Image PurchaseNormal
        {
            get { return ResourceCustom.purchase_normal_x2; }
        }

        public Image PurchaseHover
        {
            get { return ResourceCustom.purchase_hover_x2; }
        }

        public Image PurchaseDown
        {
            get { return ResourceCustom.purchase_down_x2; }
        }

        /// <summary>
        /// These return System.Drawing.Icon rather than Image, so they can be assigned where an
        /// Icon is required, such as Form.Icon or NotifyIcon.Icon.
        /// </summary>
        public Icon AppIcon
        {
            get { return ResourceCustom.audio_recorder; }
        }


        /// <summary>
        /// Recording and paused states each read their own icon, logo_fresh and logo_stop, so a
        /// caller can swap the shown icon as recording starts and pauses.
        /// </summary>
        public Icon RecordingIcon
        {
            get { return ResourceCustom.logo_fresh; }
        }


        public Icon PausedIcon
        {
            get { return ResourceCustom.logo_stop; }
        }

        public Icon FeedbackIcon
        {
            get { return ResourceCustom.feedback; }
        }
        #endregion
    }
}
