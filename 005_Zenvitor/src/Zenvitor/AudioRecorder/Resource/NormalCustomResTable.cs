/*
 * Supplies one fixed visual theme. Each colour getter builds a System.Drawing.Color from literal
 * channel values, and each image or icon getter returns a member of ResourceCustom, ResourceEditor
 * or Properties.Resources unchanged. The class has no fields, caches nothing and derives no value
 * from another member, so the getters can be called in any order and any number of times. Many
 * roles share one literal colour or one resource image. A colour change must therefore be repeated
 * at every getter that carries the same literal, while replacing a resource image changes every
 * state that returns it.
 */
using System.Drawing;

namespace Zenvitor.AudioRecorder.Resource
{
    /// <summary>
    /// Implements IResTable, so every member the interface declares must keep its exact name and
    /// type here, including spellings such as ContentSeperatorColor and SetlectFolderBtnDown.
    /// Renaming one stops the class from satisfying the interface and fails the build. With no
    /// access modifier the class is internal to its assembly.
    /// </summary>
    class NormalCustomResTable : IResTable
    {
        #region colors

        // header 
        public Color MainWinHeaderBackColor { get { return Color.FromArgb(238, 238, 238); } }
        /// <summary>
        /// Unlike the greys around it, this colour has unequal channels (180, 223, 236), and that
        /// triple appears nowhere else in the table, so changing it affects only this role.
        /// </summary>
        public Color MainWinHeaderBottomColor { get { return Color.FromArgb(180, 223, 236); } }
        /// <summary>
        /// Header text uses 102 per channel, darker than the 123 grey used for text in the
        /// navigation, list, content and link groups, which makes it the darkest grey text colour
        /// in the table.
        /// </summary>
        public Color MainWinHeaderForeColor { get { return Color.FromArgb(102, 102, 102); } }

        // navigation
        public Color NavigationBackColor { get { return Color.FromArgb(238, 238, 238); } }
        /// <summary>
        /// Color.Transparent has alpha 0, so a fill drawn with it leaves the pixels beneath
        /// unchanged. Only the hover state below gives navigation items an opaque fill of their
        /// own.
        /// </summary>
        public Color NavigationItemNormalBackColor { get { return Color.Transparent; } }
        /// <summary>
        /// Normal item text is the shared 123 grey. On hover both colours change: the text becomes
        /// White and the fill becomes the 114, 190, 212 accent, which is also returned for the
        /// content header panel, round buttons, link hover and the playlist header.
        /// </summary>
        public Color NavigationItemNormalForeColor { get { return Color.FromArgb(123, 123, 123); } }
        public Color NavigationItemHoverBackColor { get { return Color.FromArgb(114, 190, 212); } }
        /// <summary>
        /// White on the accent fill is the same pairing that RoundButtonForeColor and
        /// PlayListHeaderForeColor give, so hovered navigation items match those controls.
        /// </summary>
        public Color NavigationItemHoverForeColor { get { return Color.White; } }

        // main list
        public Color MainListBackColor { get { return Color.White; } }
        /// <summary>
        /// The list header and the list body are both White, so MainListHeaderBottomBorderColor,
        /// the 238 grey, is the only colour that separates header from rows.
        /// </summary>
        public Color MainListHeaderBackColor { get { return Color.White; } }
        public Color MainListHeaderBottomBorderColor { get { return Color.FromArgb(238, 238, 238); } }
        /// <summary>
        /// Header text uses the same 123 grey as the even and odd rows, so the header is
        /// distinguished by its border rather than by text colour.
        /// </summary>
        public Color MainListHeaderForeColor { get { return Color.FromArgb(123, 123, 123); } }
        /// <summary>
        /// Even and odd row fills differ by 7 per channel (248 against White's 255), while both
        /// rows use 123 grey text, so only the fill tells neighbouring rows apart.
        /// </summary>
        public Color MainListEvenRowBackColor { get { return Color.FromArgb(248, 248, 248); } }
        public Color MainListEvenRowForeColor { get { return Color.FromArgb(123, 123, 123); } }
        public Color MainListOddRowBackColor { get { return Color.White; } }
        public Color MainListOddRowForeColor { get { return Color.FromArgb(123, 123, 123); } }
        /// <summary>
        /// The hover fill (245, 249, 250) is lighter than the selected fill (216, 242, 250) in red
        /// and green and equal in blue. Both states use the 114, 190, 212 accent for text, so only
        /// the fill separates a hovered row from a selected one.
        /// </summary>
        public Color MainListNormalHoverBackColor { get { return Color.FromArgb(245, 249, 250); } }
        public Color MainListNormalHoverForeColor { get { return Color.FromArgb(114, 190, 212); } }
        public Color MainListNormalSelectedBackColor { get { return Color.FromArgb(216, 242, 250); } }
        public Color MainListNormalSelectedForeColor { get { return Color.FromArgb(114, 190, 212); } }
        /// <summary>
        /// The editing cell and the editing selected row return identical pairs (fill 178, 217,
        /// 236, text 32, 122, 204). That text colour is not the shared accent, and changing one
        /// pair without the other makes the cell and its row differ.
        /// </summary>
        public Color MainListEditingCellBackColor { get { return Color.FromArgb(178, 217, 236); } }
        public Color MainListEditingCellForeColor { get { return Color.FromArgb(32, 122, 204); } }
        public Color MainListEditingSelectedBackColor { get { return Color.FromArgb(178, 217, 236); } }
        public Color MainListEditingSelectedForeColor { get { return Color.FromArgb(32, 122, 204); } }

        // content panel
        public Color ContentHeaderPanelBackColor { get { return Color.FromArgb(114, 190, 212); } }
        /// <summary>
        /// Content text uses the same 123 grey as the navigation, list and link text, which keeps
        /// body text uniform across panels.
        /// </summary>
        public Color ContentForeColor { get { return Color.FromArgb(123, 123, 123); } }
        public Color ContentHighlightColor { get { return Color.FromArgb(114, 190, 212); } }
        /// <summary>
        /// There are two separator shades. The standard one is the 238 grey, equal to the header
        /// and navigation backgrounds. The darker one is 226, 12 lower per channel, and stays
        /// visible against a 238 background, where the lighter shade cannot.
        /// </summary>
        public Color ContentSeperatorColor { get { return Color.FromArgb(238, 238, 238); } }
        public Color ContentSeperatorDarkColor { get { return Color.FromArgb(226, 226, 226); } }

        // button
        public Color RoundButtonNormalBackColor { get { return Color.FromArgb(114, 190, 212); } }
        /// <summary>
        /// The checked fill (61, 142, 166) is the same literal as RoundTextBoxHoverBorderColor and
        /// RoundSearchHoverBackColor, so these three darker-accent roles only stay matched if all
        /// of them are edited together.
        /// </summary>
        public Color RoundButtonCheckedBackColor { get { return Color.FromArgb(61, 142, 166); } }
        public Color RoundButtonHoverBackColor { get { return Color.FromArgb(87, 166, 189); } }
        /// <summary>
        /// White text is shared by all three fill states, so the text does not change when a button
        /// moves between normal, hover and checked.
        /// </summary>
        public Color RoundButtonForeColor { get { return Color.White; } }

        // textbox
        public Color RoundTextBoxNormalBorderColor1 { get { return Color.FromArgb(189, 189, 189); } }
        public Color RoundTextBoxNormalBorderColor2 { get { return Color.FromArgb(222, 222, 222); } }
        public Color RoundTextBoxNormalBorderColor3 { get { return Color.FromArgb(238, 238, 238); } }
        /// <summary>
        /// Hover replaces the three normal shades with one colour, the darker accent 61, 142, 166,
        /// which is also used for checked round buttons and hovered search controls.
        /// </summary>
        public Color RoundTextBoxHoverBorderColor { get { return Color.FromArgb(61, 142, 166); } }

        // round search control
        public Color RoundSearchNormalBackColor { get { return Color.FromArgb(117, 170, 185); } }
        public Color RoundSearchHoverBackColor { get { return Color.FromArgb(61, 142, 166); } }

        // link label
        public Color LinkNormalColor { get { return Color.FromArgb(123, 123, 123); } }
        public Color LinkHoverColor { get { return Color.FromArgb(114, 190, 212); } }
        #endregion

        // spectrum
        public Color SpectrumBackColor { get { return Color.Transparent; } }

        // feedback 
        public Color FeedBackBandsColor { get { return Color.FromArgb(197, 219, 223); } }

        // play control process bar
        public Color ProcessBarPassed { get { return Color.FromArgb(181, 204, 222); } }
        /// <summary>
        /// The passed part (181, 204, 222) and the remaining part (217, 221, 222) differ in red by
        /// 36 and in green by 17, with blue equal at 222. That small gap is what makes the played
        /// portion visible.
        /// </summary>
        public Color ProcessBarFuture { get { return Color.FromArgb(217, 221, 222); } }

        // index control
        public Color IndexControlBackColor { get { return Color.FromArgb(178, System.Drawing.Color.White); } }

        // play list
        public Color PlayListHeaderBackColor { get { return Color.FromArgb(114, 190, 212); } }
        /// <summary>
        /// White text on the shared accent fill gives the playlist header the same look as hovered
        /// navigation items and round buttons.
        /// </summary>
        public Color PlayListHeaderForeColor { get { return Color.White; } }

        // message box
        public Color HoverRedColor { get { return Color.FromArgb(212, 114, 114); } }
        /// <summary>
        /// Each channel of the down red (176, 95, 95) is about 83 percent of the hover red (212,
        /// 114, 114); for example 212 × 0.83 ≈ 176 and 114 × 0.83 ≈ 95. This keeps the pressed red
        /// darker than the hovered red.
        /// </summary>
        public Color DownRedColor { get { return Color.FromArgb(176, 95, 95); } }

        /// <summary>
        /// Both progress fills are drawn against a 240, 242, 245 track. The error fill (212, 114,
        /// 114) is the same literal as HoverRedColor, so the two reds only stay equal while both
        /// getters are edited together.
        /// </summary>
        public Color ProgressBackColor { get { return Color.FromArgb(240, 242, 245); } }
        /// <summary>
        /// The normal progress fill (138, 212, 115) appears nowhere else in the table, so changing
        /// it affects only progress bars that read this getter.
        /// </summary>
        public Color ProgressNormalForeColor { get { return Color.FromArgb(138, 212, 115); } }
        public Color ProgressErrorForeColor { get { return Color.FromArgb(212, 114, 114); } }

        /// <summary>
        /// The title colour 57, 155, 212 appears nowhere else in the table, so it can be changed
        /// without affecting any other role.
        /// </summary>
        public Color RegisterBenifitTitleColor { get { return Color.FromArgb(57, 155, 212); } }
        #region resources
        /// <summary>
        /// Image getters start here. Each one returns the named resource member as is, with no null
        /// check, fallback or caching, so whatever that member yields reaches the caller unchanged.
        /// </summary>
        public Image HeaderIcon { get { return Resource.ResourceCustom.logo24; } }

        // header buttons
        public Image HeaderMinBtnNormal { get { return Resource.ResourceCustom.min_normal; } }
        /// <summary>
        /// Min, Max, Restore, Close, Menu, Options and Lang each have their own Normal, Hover and
        /// Down resources, and none of them is shared with another header button. Restyling one
        /// button never touches another.
        /// </summary>
        public Image HeaderMinBtnHover { get { return Resource.ResourceCustom.min_hover; } }
        public Image HeaderMinBtnDown { get { return Resource.ResourceCustom.min_down; } }

        public Image HeaderMaxBtnNormal { get { return Resource.ResourceCustom.max_normal; } }
        public Image HeaderMaxBtnHover { get { return Resource.ResourceCustom.max_hover; } }
        public Image HeaderMaxBtnDown { get { return Resource.ResourceCustom.max_down; } }

        public Image HeaderRestoreBtnNormal { get { return Resource.ResourceCustom.restore_normal; } }
        public Image HeaderRestoreBtnHover { get { return Resource.ResourceCustom.restore_hover; } }
        public Image HeaderRestoreBtnDown { get { return Resource.ResourceCustom.restore_down; } }

        public Image HeaderCloseBtnNormal { get { return Resource.ResourceCustom.close_normal; } }
        public Image HeaderCloseBtnHover { get { return Resource.ResourceCustom.close_hover; } }
        public Image HeaderCloseBtnDown { get { return Resource.ResourceCustom.close_down; } }

        public Image HeaderMenuBtnNormal { get { return Resource.ResourceCustom.menu_normal; } }
        public Image HeaderMenuBtnHover { get { return Resource.ResourceCustom.menu_hover; } }
        public Image HeaderMenuBtnDown { get { return Resource.ResourceCustom.menu_down; } }

        public Image HeaderOptionsBtnNormal { get { return Resource.ResourceCustom.options_normal; } }
        public Image HeaderOptionsBtnHover { get { return Resource.ResourceCustom.options_hover; } }
        public Image HeaderOptionsBtnDown { get { return Resource.ResourceCustom.options_down; } }

        public Image HeaderLangBtnNormal { get { return Resource.ResourceCustom.language_normal; } }
        public Image HeaderLangBtnHover { get { return Resource.ResourceCustom.language_hover; } }
        public Image HeaderLangBtnDown { get { return Resource.ResourceCustom.language_down; } }

        /// <summary>
        /// The sizing grip is a single image with no state variants.
        /// </summary>
        public Image SizingGrip { get { return Resource.ResourceCustom.sizing; } }

        // spectrum
        public Image Musical1 { get { return Resource.ResourceCustom.musical1; } }
        /// <summary>
        /// The digits in Musical1 to Musical7 match the digits in the resource names musical1 to
        /// musical7, so the seven images keep the same order on both sides; MusicalBackground is a
        /// separate resource.
        /// </summary>
        public Image Musical2 { get { return Resource.ResourceCustom.musical2; } }
        public Image Musical3 { get { return Resource.ResourceCustom.musical3; } }
        public Image Musical4 { get { return Resource.ResourceCustom.musical4; } }
        public Image Musical5 { get { return Resource.ResourceCustom.musical5; } }
        public Image Musical6 { get { return Resource.ResourceCustom.musical6; } }
        public Image Musical7 { get { return Resource.ResourceCustom.musical7; } }
        public Image MusicalBackground { get { return Resource.ResourceCustom.musical_bkg; } }

        // feedback
        public Image Mike { get { return Resource.ResourceCustom.mike; } }
        /// <summary>
        /// The microphone has a plain image and a flash image, and no hover or down states.
        /// </summary>
        public Image MikeFlash { get { return Resource.ResourceCustom.mike_flash; } }

        // navigations
        public Image LeftRecorderNormal { get { return Resource.ResourceCustom.recorder_left; } }
        /// <summary>
        /// Each navigation entry has only a Normal and a Hover image, with no Down image. The
        /// resource names use mixed suffixes (recorder_left, library_left_normal, search_normal),
        /// but each entry pairs with its own hover resource.
        /// </summary>
        public Image LeftRecorderHover { get { return Resource.ResourceCustom.recorder_left_hover; } }
        public Image LeftLibraryNormal { get { return Resource.ResourceCustom.library_left_normal; } }
        public Image LeftLibraryHover { get { return Resource.ResourceCustom.library_left_hover; } }
        public Image LeftSearchNormal { get { return Resource.ResourceCustom.search_normal; } }
        public Image LeftSearchHover { get { return Resource.ResourceCustom.search_hover; } }
        public Image LeftDownloadNormal { get { return Resource.ResourceCustom.download_left; } }
        public Image LeftDownloadHover { get { return Resource.ResourceCustom.download_left_hover; } }
        public Image LeftRadioNormal { get { return Resource.ResourceCustom.radio_left; } }
        public Image LeftRadioHover { get { return Resource.ResourceCustom.radio_left_hover; } }
        /// <summary>
        /// CreatePlaylist is a single image backed by add_tab, with no state variants.
        /// </summary>
        public Image CreatePlaylist { get { return Resource.ResourceCustom.add_tab; } }

        // content left
        public Image CircleTaskNormal { get { return Resource.ResourceCustom.task; } }
        /// <summary>
        /// Every Circle button is a Normal, Hover, Down triple backed by three distinct resources.
        /// Within this group only the play triple reuses images that another group also returns.
        /// </summary>
        public Image CircleTaskHover { get { return Resource.ResourceCustom.task_hover; } }
        public Image CircleTaskDown { get { return Resource.ResourceCustom.task_down; } }
        public Image CircleAddLocalMusicNormal { get { return Resource.ResourceCustom.add_local_music; } }
        public Image CircleAddLocalMusicHover { get { return Resource.ResourceCustom.add_local_music_hover; } }
        public Image CircleAddLocalMusicDown { get { return Resource.ResourceCustom.add_local_music_down; } }
        public Image CircleOpenFolderNormal { get { return Resource.ResourceCustom.openfold; } }
        /// <summary>
        /// The open-folder hover and down getters are spelled CircleOpenFoldeHover and
        /// CircleOpenFoldeDown, unlike CircleOpenFolderNormal, so code referring to them must use
        /// these exact names.
        /// </summary>
        public Image CircleOpenFoldeHover { get { return Resource.ResourceCustom.openfold_hover; } }
        public Image CircleOpenFoldeDown { get { return Resource.ResourceCustom.openfold_down; } }
        public Image CircleIdentifyNormal { get { return Resource.ResourceCustom.identify; } }
        public Image CircleIdentifyHover { get { return Resource.ResourceCustom.identify_hover; } }
        public Image CircleIdentifyDown { get { return Resource.ResourceCustom.identify_down; } }
        public Image CircleDeleteNormal { get { return Resource.ResourceCustom.delete; } }
        public Image CircleDeleteHover { get { return Resource.ResourceCustom.delete_hover; } }
        public Image CircleDeleteDown { get { return Resource.ResourceCustom.delete_down; } }
        public Image CircleRemoveNormal { get { return Resource.ResourceCustom.remove; } }
        public Image CircleRemoveHover { get { return Resource.ResourceCustom.remove_hover; } }
        public Image CircleRemoveDown { get { return Resource.ResourceCustom.remove_down; } }
        public Image CircleEditNameNormal { get { return Resource.ResourceCustom.edit_name; } }
        public Image CircleEditNameHover { get { return Resource.ResourceCustom.edit_name_hover; } }
        public Image CircleEditNameDown { get { return Resource.ResourceCustom.edit_name_down; } }
        public Image CircleAddItunesNormal { get { return Resource.ResourceCustom.add_itunes; } }
        public Image CircleAddItunesHover { get { return Resource.ResourceCustom.add_itunes_hover; } }
        public Image CircleAddItunesDown { get { return Resource.ResourceCustom.add_itunes_down; } }
        public Image CircleEditAudioNormal { get { return Resource.ResourceCustom.edit; } }
        public Image CircleEditAudioHover { get { return Resource.ResourceCustom.edit_hover; } }
        public Image CircleEditAudioDown { get { return Resource.ResourceCustom.edit_down; } }
        public Image CircleConvertNormal { get { return Resource.ResourceCustom.convert; } }
        public Image CircleConvertHover { get { return Resource.ResourceCustom.convert_hover; } }
        public Image CircleConvertDown { get { return Resource.ResourceCustom.convert_down; } }
        /// <summary>
        /// play_btn, play_btn_hover and play_btn_down are also returned by PlayButtonNormal,
        /// PlayButtonHover and PlayButtonDown in the recorder group, so replacing those resources
        /// changes both buttons.
        /// </summary>
        public Image CirclePlayNormal { get { return Resource.ResourceCustom.play_btn; } }
        public Image CirclePlayHover { get { return Resource.ResourceCustom.play_btn_hover; } }
        public Image CirclePlayDown { get { return Resource.ResourceCustom.play_btn_down; } }
        public Image CircleSettingsNormal { get { return Resource.ResourceCustom.set; } }
        public Image CircleSettingsHover { get { return Resource.ResourceCustom.set_hover; } }
        public Image CircleSettingsDown { get { return Resource.ResourceCustom.set_down; } }

        // arrow
        public Image LeftArrowNormal { get { return Resource.ResourceCustom.left_arrow_white; } }
        /// <summary>
        /// Left-arrow hover and down both return left_arrow_blue, so the Down state shows the same
        /// image as Hover. The right arrow instead moves from gray to white to blue across its
        /// three states.
        /// </summary>
        public Image LeftArrowHover { get { return Resource.ResourceCustom.left_arrow_blue; } }
        public Image LeftArrowDown { get { return Resource.ResourceCustom.left_arrow_blue; } }
        public Image RightArrowNormal { get { return Resource.ResourceCustom.right_arrow_gray; } }
        public Image RightArrowHover { get { return Resource.ResourceCustom.right_arrow_white; } }
        public Image RightArrowDown { get { return Resource.ResourceCustom.right_arrow_blue; } }
        /// <summary>
        /// The combo arrow has only Normal (gray) and Hover (blue) images, with no Down state.
        /// </summary>
        public Image CboArrowNormal { get { return Resource.ResourceCustom.arrow_down_gray; } }
        public Image CboArrowHover { get { return Resource.ResourceCustom.arrow_down_blue; } }

        // search - music
        public Image SearchButton { get { return Resource.ResourceCustom.search_tab_search; } }
        /// <summary>
        /// Each search tab is a single image with no state variants.
        /// </summary>
        public Image TopAlbumsButton { get { return Resource.ResourceCustom.search_tab_star; } }
        public Image TopSongsButton { get { return Resource.ResourceCustom.search_tab_good; } }

        // search - download
        public Image DownloadStartNormal { get { return Resource.ResourceCustom.download_start; } }
        /// <summary>
        /// For start and pause, Normal and On return the same resource, and Hover and Down return
        /// the same hover resource. Each of these two buttons therefore shows only two distinct
        /// looks across its four states.
        /// </summary>
        public Image DownloadStartOn { get { return Resource.ResourceCustom.download_start; } }
        public Image DownloadStartHover { get { return Resource.ResourceCustom.download_start_hover; } }
        public Image DownloadStartDown { get { return Resource.ResourceCustom.download_start_hover; } }
        public Image DownloadPauseNormal { get { return Resource.ResourceCustom.download_stop; } }
        public Image DownloadPauseOn { get { return Resource.ResourceCustom.download_stop; } }
        public Image DownloadPauseHover { get { return Resource.ResourceCustom.download_stop_hover; } }
        public Image DownloadPauseDown { get { return Resource.ResourceCustom.download_stop_hover; } }
        /// <summary>
        /// Cancel, play-music and download-music, by contrast, have four distinct resources each,
        /// for Normal, On, Hover and Down.
        /// </summary>
        public Image DownloadCancelNormal { get { return Resource.ResourceCustom.cancel_small_normal; } }
        public Image DownloadCancelOn { get { return Resource.ResourceCustom.cancel_small_on; } }
        public Image DownloadCancelHover { get { return Resource.ResourceCustom.cancel_small_hover; } }
        public Image DownloadCancelDown { get { return Resource.ResourceCustom.cancel_small_down; } }
        public Image PlayMusicNormal { get { return Resource.ResourceCustom.play_music_normal; } }
        public Image PlayMusicOn { get { return Resource.ResourceCustom.play_music_on; } }
        public Image PlayMusicHover { get { return Resource.ResourceCustom.play_music_hover; } }
        public Image PlayMusicDown { get { return Resource.ResourceCustom.play_music_down; } }
        public Image DownloadMusicNormal { get { return Resource.ResourceCustom.download_music_normal; } }
        public Image DownloadMusicOn { get { return Resource.ResourceCustom.download_music_on; } }
        public Image DownloadMusicHover { get { return Resource.ResourceCustom.download_music_hover; } }
        public Image DownloadMusicDown { get { return Resource.ResourceCustom.download_music_down; } }
        public Image SearchMusicNormal { get { return Resource.ResourceCustom.search_music_normal; } }
        /// <summary>
        /// SearchMusicOn returns search_music_normal, the same image as SearchMusicNormal, while
        /// Hover and Down have their own resources.
        /// </summary>
        public Image SearchMusicOn { get { return Resource.ResourceCustom.search_music_normal; } }
        public Image SearchMusicHover { get { return Resource.ResourceCustom.search_music_hover; } }
        public Image SearchMusicDown { get { return Resource.ResourceCustom.search_music_down; } }
        /// <summary>
        /// DownloadNormal and DownloadOn are distinct. The wait and error getters after them return
        /// one resource for both Normal and On, so those indicators look the same in either state.
        /// </summary>
        public Image DownloadNormal { get { return Resource.ResourceCustom.download_normal; } }
        public Image DownloadOn { get { return Resource.ResourceCustom.download_on; } }
        public Image DownloadWaitNormal { get { return Resource.ResourceCustom.wait; } }
        public Image DownloadWaitOn { get { return Resource.ResourceCustom.wait; } }
        public Image DownloadErrorNormal { get { return Resource.ResourceCustom.error; } }
        public Image DownloadErrorOn { get { return Resource.ResourceCustom.error; } }
        public Image MusicCoverNormal { get { return Resource.ResourceCustom.music_cover_normal; } }
        /// <summary>
        /// MusicCoverHover returns the resource named music_cover_on rather than a hover-named one,
        /// and no Down state is given.
        /// </summary>
        public Image MusicCoverHover { get { return Resource.ResourceCustom.music_cover_on; } }

        // radio
        public Image RadioArrowNormal { get { return Resource.ResourceCustom.radio_arrow_normal; } }
        /// <summary>
        /// The radio arrow, share and favourite buttons each have four distinct resources for
        /// Normal, On, Hover and Down.
        /// </summary>
        public Image RadioArrowOn { get { return Resource.ResourceCustom.radio_arrow_on; } }
        public Image RadioArrowHover { get { return Resource.ResourceCustom.radio_arrow_hover; } }
        public Image RadioArrowDown { get { return Resource.ResourceCustom.radio_arrow_down; } }
        public Image RadioShareNormal { get { return Resource.ResourceCustom.share_normal; } }
        public Image RadioShareOn { get { return Resource.ResourceCustom.share_on; } }
        public Image RadioShareHover { get { return Resource.ResourceCustom.share_hover; } }
        public Image RadioShareDown { get { return Resource.ResourceCustom.share_down; } }
        public Image RadioFavoriteNormal { get { return Resource.ResourceCustom.favorite_normal; } }
        public Image RadioFavoriteOn { get { return Resource.ResourceCustom.favorite_on; } }
        public Image RadioFavoriteHover { get { return Resource.ResourceCustom.favorite_hover; } }
        public Image RadioFavoriteDown { get { return Resource.ResourceCustom.favorite_down; } }
        /// <summary>
        /// RadioFavorited returns favorite_hover, the same image as RadioFavoriteHover, so a
        /// favourited item looks like a hovered favourite button.
        /// </summary>
        public Image RadioFavorited { get { return Resource.ResourceCustom.favorite_hover; } }
        /// <summary>
        /// Unfavourite uses the four delete_small resources, one per state, rather than any
        /// favourite image.
        /// </summary>
        public Image RadioUnfavoriteNormal { get { return Resource.ResourceCustom.delete_small_normal; } }
        public Image RadioUnfavoriteOn { get { return Resource.ResourceCustom.delete_small_on; } }
        public Image RadioUnfavoriteHover { get { return Resource.ResourceCustom.delete_small_hover; } }
        public Image RadioUnfavoriteDown { get { return Resource.ResourceCustom.delete_small_down; } }

        // recorder
        public Image BackButtonNormal { get { return Resource.ResourceCustom.back_normal; } }
        /// <summary>
        /// The back button is a Normal, Hover, Down triple with its own resources.
        /// </summary>
        public Image BackButtonHover { get { return Resource.ResourceCustom.back_hover; } }
        public Image BackButtonDown { get { return Resource.ResourceCustom.back_down; } }

        public Image PlayButtonNormal { get { return Resource.ResourceCustom.play_btn; } }
        public Image PlayButtonHover { get { return Resource.ResourceCustom.play_btn_hover; } }
        public Image PlayButtonDown { get { return Resource.ResourceCustom.play_btn_down; } }
        /// <summary>
        /// The record button's triple uses the recorde_btn resources, separate from the recorder
        /// triple further down that returns the recorder, recorder_hover and recorder_down images.
        /// </summary>
        public Image RecordButtonNormal { get { return Resource.ResourceCustom.recorde_btn; } }
        public Image RecordButtonHover { get { return Resource.ResourceCustom.recorde_btn_hover; } }
        public Image RecordButtonDown { get { return Resource.ResourceCustom.recorde_btn_down; } }
        /// <summary>
        /// There are two default covers: playing uses default_mp3_cover and recording uses disc_bg.
        /// RecorderDiscCoverPlay, further down, is a third disc resource.
        /// </summary>
        public Image PlayingDiskCoverDefault { get { return Resource.ResourceCustom.default_mp3_cover; } }
        public Image RecordingDiskCoverDefault { get { return Resource.ResourceCustom.disc_bg; } }

        // content common
        public Image SchedulerNormal { get { return Resource.ResourceCustom.schaduler; } }
        /// <summary>
        /// The scheduler images are shared. schaduler is also returned by EditorPlayTime, and
        /// schaduler_hover by iTunesWaiting and ConvertWaiting, so editing these images changes
        /// those roles too.
        /// </summary>
        public Image SchedulerHover { get { return Resource.ResourceCustom.schaduler_hover; } }
        public Image SchedulerDown { get { return Resource.ResourceCustom.schaduler_down; } }
        /// <summary>
        /// Play, Record, Pause, Resume, Stop and Next are each a Normal, Hover, Down triple with
        /// distinct resources, separate from the Player-prefixed images below.
        /// </summary>
        public Image PlayNormal { get { return Resource.ResourceCustom.play; } }
        public Image PlayHover { get { return Resource.ResourceCustom.play_hover; } }
        public Image PlayDown { get { return Resource.ResourceCustom.play_down; } }
        public Image RecordNormal { get { return Resource.ResourceCustom.recorder; } }
        public Image RecordHover { get { return Resource.ResourceCustom.recorder_hover; } }
        public Image RecordDown { get { return Resource.ResourceCustom.recorder_down; } }
        public Image PauseNormal { get { return Resource.ResourceCustom.pause; } }
        public Image PauseHover { get { return Resource.ResourceCustom.pause_hover; } }
        public Image PauseDown { get { return Resource.ResourceCustom.pause_down; } }
        public Image ResumeNormal { get { return Resource.ResourceCustom.resume; } }
        public Image ResumeHover { get { return Resource.ResourceCustom.resume_hover; } }
        public Image ResumeDown { get { return Resource.ResourceCustom.resume_down; } }
        public Image StopNormal { get { return Resource.ResourceCustom.stop; } }
        public Image StopHover { get { return Resource.ResourceCustom.stop_hover; } }
        public Image StopDown { get { return Resource.ResourceCustom.stop_down; } }
        public Image NextNormal { get { return Resource.ResourceCustom.next; } }
        public Image NextHover { get { return Resource.ResourceCustom.next_hover; } }
        public Image NextDown { get { return Resource.ResourceCustom.next_down; } }
        /// <summary>
        /// The player has its own background, its own time background and its own control images.
        /// Among its controls only Last and Next add a Disable image; Play, Stop, Favorite, Volume
        /// and Muted have none.
        /// </summary>
        public Image PlayerBackground { get { return Resource.ResourceCustom.player_bg; } }
        public Image PlayerPlayNormal { get { return Resource.ResourceCustom.player_play_normal; } }
        public Image PlayerPlayHover { get { return Resource.ResourceCustom.player_play_hover; } }
        public Image PlayerPlayDown { get { return Resource.ResourceCustom.player_play_down; } }
        public Image PlayerStopNormal { get { return Resource.ResourceCustom.player_stop_normal; } }
        public Image PlayerStopHover { get { return Resource.ResourceCustom.player_stop_hover; } }
        public Image PlayerStopDown { get { return Resource.ResourceCustom.player_stop_down; } }
        public Image PlayerLastNormal { get { return Resource.ResourceCustom.player_pre_normal; } }
        public Image PlayerLastHover { get { return Resource.ResourceCustom.player_pre_hover; } }
        public Image PlayerLastDown { get { return Resource.ResourceCustom.player_pre_down; } }
        public Image PlayerLastDisable { get { return Resource.ResourceCustom.player_pre_disable; } }
        public Image PlayerNextNormal { get { return Resource.ResourceCustom.player_next_normal; } }
        public Image PlayerNextHover { get { return Resource.ResourceCustom.player_next_hover; } }
        public Image PlayerNextDown { get { return Resource.ResourceCustom.player_next_down; } }
        public Image PlayerNextDisable { get { return Resource.ResourceCustom.player_next_disable; } }
        /// <summary>
        /// The player's favourite triple uses the click_favorit resources, not the favorite
        /// resources returned for radio items.
        /// </summary>
        public Image PlayerFavoriteNormal { get { return Resource.ResourceCustom.click_favorit_normal; } }
        public Image PlayerFavoriteHover { get { return Resource.ResourceCustom.click_favorit_hover; } }
        public Image PlayerFavoriteDown { get { return Resource.ResourceCustom.click_favorit_down; } }
        /// <summary>
        /// Volume and Muted are two separate triples, backed by the sound resources and the soud_no
        /// resources respectively.
        /// </summary>
        public Image PlayerVolumeNormal { get { return Resource.ResourceCustom.sound_normal; } }
        public Image PlayerVolumeHover { get { return Resource.ResourceCustom.sound_hover; } }
        public Image PlayerVolumeDown { get { return Resource.ResourceCustom.sound_down; } }
        public Image PlayerMutedNormal { get { return Resource.ResourceCustom.soud_no_normal; } }
        public Image PlayerMutedHover { get { return Resource.ResourceCustom.soud_no_hover; } }
        public Image PlayerMutedDown { get { return Resource.ResourceCustom.soud_no_down; } }
        public Image PlayerTimeBackground { get { return Resource.ResourceCustom.time_bg; } }

        // playlist
        public Image PlayerVolumeBackground { get { return Resource.ResourceCustom.sound_controlbar_bg; } }
        /// <summary>
        /// For both the mute bar and the unmute bar, Down returns the hover resource, so each bar
        /// shows two looks across its three states.
        /// </summary>
        public Image PlayerVolumeMuteNormal { get { return Resource.ResourceCustom.soundmute_bar_normal; } }
        public Image PlayerVolumeMuteHover { get { return Resource.ResourceCustom.soundmute_bar_hover; } }
        public Image PlayerVolumeMuteDown { get { return Resource.ResourceCustom.soundmute_bar_hover; } }
        public Image PlayerVolumeUnmuteNormal { get { return Resource.ResourceCustom.soundunmute_bar_normal; } }       
        public Image PlayerVolumeUnmuteHover { get { return Resource.ResourceCustom.soundunmute_bar_hover; } }
        public Image PlayerVolumeUnmuteDown { get { return Resource.ResourceCustom.soundunmute_bar_hover; } }

        // recorder
        public Image RecorderDiscCoverPlay { get { return Resource.ResourceCustom.recorder_disc_cover_play; } }
        /// <summary>
        /// ErrorWarning returns the same error resource as DownloadErrorNormal, DownloadErrorOn,
        /// iTunesError, ConvertError, ProcessError and IdentifyFailed, so replacing that image
        /// changes all of them.
        /// </summary>
        public Image ErrorWarning {get {return Resource.ResourceCustom.error;}}

        // task
        public Image iTunesLogo { get { return Resource.ResourceCustom.itunes_logo; } }
        /// <summary>
        /// The iTunes task states map to shared status images: waiting uses the scheduler hover
        /// image, processing the wait image, finished itunes_ok and error the shared error image.
        /// </summary>
        public Image iTunesWaiting { get { return Resource.ResourceCustom.schaduler_hover; } }
        public Image iTunesProcessing { get { return Resource.ResourceCustom.wait; } }
        public Image iTunesFinished { get { return Resource.ResourceCustom.itunes_ok; } }
        public Image iTunesError { get { return Resource.ResourceCustom.error; } }

        /// <summary>
        /// The convert states map to exactly the same four resources as the iTunes states above, so
        /// the two task lists show identical status icons.
        /// </summary>
        public Image ConvertWaiting { get { return Resource.ResourceCustom.schaduler_hover; } }
        public Image ConvertConverting { get { return Resource.ResourceCustom.wait; } }
        public Image ConvertFinished { get { return Resource.ResourceCustom.itunes_ok; } }
        public Image ConvertError { get { return Resource.ResourceCustom.error; } }

        // audio editor
        public Image AudioFileProcessing { get { return Resource.ResourceCustom.wait; } }
        /// <summary>
        /// AudioExported has its own resource. AudioFileProcessing, just before it, returns the
        /// shared wait image.
        /// </summary>
        public Image AudioExported { get { return Resource.ResourceCustom.audio_exported; } }

        // check
        public Image CheckHook { get { return Resource.ResourceCustom.check_hook; } }

        // menu
        public Image AudioConvertorNormal { get { return Resource.ResourceCustom.audio_covertor; } }
        /// <summary>
        /// Menu entries are Normal and Hover pairs with no Down image; each pair is backed by its
        /// own two resources.
        /// </summary>
        public Image AudioConvertorHover { get { return Resource.ResourceCustom.audio_covertor_hover; } }
        public Image AudioEditorNormal { get { return Resource.ResourceCustom.audio_edit; } }
        public Image AudioEditorHover { get { return Resource.ResourceCustom.audio_edit_hover; } }
        public Image ToiTunesNormal { get { return Resource.ResourceCustom.to_itunes; } }
        public Image ToiTunesHover { get { return Resource.ResourceCustom.to_itunes_hover; } }
        public Image VideoToMP3Normal { get { return Resource.ResourceCustom.videotomusic; } }
        public Image VideoToMP3Hover { get { return Resource.ResourceCustom.videotomusic_hover; } }
        public Image TaskNormal { get { return Resource.ResourceCustom.menu_task_normal; } }
        public Image TaskHover { get { return Resource.ResourceCustom.menu_task_hover; } }
        public Image OptionNormal { get { return Resource.ResourceCustom.option; } }
        public Image OptionHover { get { return Resource.ResourceCustom.option_hover; } }
        /// <summary>
        /// AboutLogo is a single image, separate from the About entry's Normal and Hover pair
        /// below.
        /// </summary>
        public Image AboutLogo { get { return Resource.ResourceCustom.about_logo; } }
        public Image SupportNormal { get { return Resource.ResourceCustom.support; } }
        public Image SupportHover { get { return Resource.ResourceCustom.support_hover; } }
        public Image CheckUpdateNormal { get { return Resource.ResourceCustom.check_update; } }
        public Image CheckUpdateHover { get { return Resource.ResourceCustom.check_update_hover; } }
        public Image RegisterNormal { get { return Resource.ResourceCustom.register; } }
        public Image RegisterHover { get { return Resource.ResourceCustom.register_hover; } }
        public Image ViewLogsNormal { get { return Resource.ResourceCustom.view_logs; } }
        public Image ViewLogsHover { get { return Resource.ResourceCustom.view_logs_hover; } }
        public Image AboutNormal { get { return Resource.ResourceCustom.about; } }
        public Image AboutHover { get { return Resource.ResourceCustom.about_hover; } }

        // converter 
        public Image ClearConvertNormal { get { return Resource.ResourceCustom.clear_convert; } }
        /// <summary>
        /// Clear, move-up and move-down for the converter are Normal and Hover pairs. The folder
        /// buttons after them are full Normal, Hover, Down triples.
        /// </summary>
        public Image ClearConvertHover { get { return Resource.ResourceCustom.clear_convert_hover; } }
        public Image MoveUpConvertNormal { get { return Resource.ResourceCustom.moveup_convert; } }
        public Image MoveUpConvertHover { get { return Resource.ResourceCustom.moveup_convert_hover; } }
        public Image MoveDownConvertNormal { get { return Resource.ResourceCustom.movedown_convert; } }
        public Image MoveDownConvertHover { get { return Resource.ResourceCustom.movedown_convert_hover; } }
        public Image SelectFolderBtnNormal { get { return Resource.ResourceCustom.select_btn; } }
        public Image SelectFolderBtnHover { get { return Resource.ResourceCustom.select_btn_hover; } }
        /// <summary>
        /// SetlectFolderBtnDown completes the select-folder triple under this spelling. The
        /// open-folder triple beside it uses distinct openfolder_btn resources.
        /// </summary>
        public Image SetlectFolderBtnDown { get { return Resource.ResourceCustom.select_btn_down; } }
        public Image OpenFolderBtnNormal { get { return Resource.ResourceCustom.openfolder_btn; } }
        public Image OpenFolderBtnHover { get { return Resource.ResourceCustom.openfolder_btn_hover; } }
        public Image OpenFolderBtnDown { get { return Resource.ResourceCustom.openfolder_btn_down; } }

        // itunes
        public Image AddItunesNormal { get { return Resource.ResourceCustom.add_ituns_normal; } }
        /// <summary>
        /// The iTunes add, remove, start and close buttons are Normal and Hover pairs, backed by
        /// resources spelled with ituns.
        /// </summary>
        public Image AddItunesHover { get { return Resource.ResourceCustom.add_ituns_hover; } }
        public Image RemoveiTunesNormal { get { return Resource.ResourceCustom.remove_ituns; } }
        public Image RemoveiTunesHover { get { return Resource.ResourceCustom.remove_ituns_hover; } }
        public Image StartiItunesNormal { get { return Resource.ResourceCustom.start_ituns_normal; } }
        public Image StartiItunesHover { get { return Resource.ResourceCustom.start_ituns_hover; } }
        public Image CloseiTunesNormal { get { return Resource.ResourceCustom.close_ituns; } }
        public Image CloseiTunesHover { get { return Resource.ResourceCustom.close_ituns_hover; } }
        /// <summary>
        /// The process states reuse done, wait and error. The wait and error images are the same
        /// ones returned by the download, iTunes, convert, audio editor and identify status
        /// getters.
        /// </summary>
        public Image ProcessDone { get { return Resource.ResourceCustom.done; } }
        public Image ProcessWaiting { get { return Resource.ResourceCustom.wait; } }
        public Image ProcessError { get { return Resource.ResourceCustom.error; } }

        // message box
        public Image MessageBoxError { get { return Resource.ResourceCustom.msgbox_error; } }
        /// <summary>
        /// Each message-box kind has its own single image with no state variants.
        /// </summary>
        public Image MessageBoxQuestion { get { return Resource.ResourceCustom.msgbox_question; } }
        public Image MessageBoxWarn { get { return Resource.ResourceCustom.msgbox_warn; } }
        public Image MessageBoxInfo { get { return Resource.ResourceCustom.msgbox_info; } }
        /// <summary>
        /// Invalid and Tick are single images, separate from the error and done status images.
        /// </summary>
        public Image Invalid { get { return Resource.ResourceCustom.invalid; } }
        public Image Tick { get { return Resource.ResourceCustom.tick; } }

        // register
        public Image TrialReminderIcon { get { return Properties.Resources.alert; } }
        /// <summary>
        /// The three register getters are the only ones in the table that read Properties.Resources
        /// instead of ResourceCustom or ResourceEditor. The lock image is the member named _lock.
        /// </summary>
        public Image RegisterIcon { get { return Properties.Resources._lock; } }
        public Image RegisterAward { get { return Properties.Resources.award; } }

        // audio editor
        public Image EditorLoadFile { get { return Resource.ResourceEditor.load_file_editor; } }
        /// <summary>
        /// Editor images mostly come from ResourceEditor. The File, Edit, Tool, Zoom and Help
        /// headings are single images, while the zoom-in and zoom-out buttons are triples.
        /// </summary>
        public Image EditorFile { get { return Resource.ResourceEditor.file_editor; } }
        public Image EditorEdit { get { return Resource.ResourceEditor.edit_editor; } }
        public Image EditorTool { get { return Resource.ResourceEditor.tool_editor; } }
        public Image EditorZoom { get { return Resource.ResourceEditor.zoom_editor; } }
        public Image EditorHelp { get { return Resource.ResourceEditor.help_editor; } }
        public Image EditorZoomInNormal { get { return Resource.ResourceEditor.zoomin_normal; } }
        public Image EditorZoomInHover { get { return Resource.ResourceEditor.zoomin_hover; } }
        public Image EditorZoomInDown { get { return Resource.ResourceEditor.zoomin_down; } }
        public Image EditorZoomOutNormal { get { return Resource.ResourceEditor.zoomout_normal; } }
        public Image EditorZoomOutHover { get { return Resource.ResourceEditor.zoomout_hover; } }
        public Image EditorZoomOutDown { get { return Resource.ResourceEditor.zoomout_down; } }
        /// <summary>
        /// EditorPlayTime returns ResourceCustom.schaduler, the same image as SchedulerNormal,
        /// rather than an editor resource.
        /// </summary>
        public Image EditorPlayTime { get { return Resource.ResourceCustom.schaduler; } }
        /// <summary>
        /// Play-all, play-selection and stop add a Disabled image to their Normal, Hover, Down
        /// triples. Pause has no disabled image, and export has Normal, Hover and Disabled but no
        /// Down.
        /// </summary>
        public Image EditorPlayAllNormal { get { return Resource.ResourceEditor.play_editor_normal; } }
        public Image EditorPlayAllHover { get { return Resource.ResourceEditor.play_editor_hover; } }
        public Image EditorPlayAllDown { get { return Resource.ResourceEditor.play_editor_down; } }
        public Image EditorPlayAllDisabled { get { return Resource.ResourceEditor.play_editor_disable; } }
        public Image EditorPlaySelNormal { get { return Resource.ResourceEditor.playselect_editor_normal; } }
        public Image EditorPlaySelHover { get { return Resource.ResourceEditor.playselect_editor_hover; } }
        public Image EditorPlaySelDown { get { return Resource.ResourceEditor.playselect_editor_down; } }
        public Image EditorPlaySelDisabled { get { return Resource.ResourceEditor.playselect_editor_disable; } }
        public Image EditorPauseNormal { get { return Resource.ResourceEditor.pause_editor_normal; } }
        public Image EditorPauseHover { get { return Resource.ResourceEditor.pause_editor_hover; } }
        public Image EditorPauseDown { get { return Resource.ResourceEditor.pause_editor_down; } }
        public Image EditorStopNormal { get { return Resource.ResourceEditor.stop_editor_normal; } }
        public Image EditorStopHover { get { return Resource.ResourceEditor.stop_editor_hover; } }
        public Image EditorStopDown { get { return Resource.ResourceEditor.stop_editor_down; } }
        public Image EditorStopDisabled { get { return Resource.ResourceEditor.stop_editor_disable; } }
        public Image EditorExportNormal { get { return Resource.ResourceEditor.export_editor_normal; } }
        public Image EditorExportHover { get { return Resource.ResourceEditor.export_editor_hover; } }
        public Image EditorExportDisabled { get { return Resource.ResourceEditor.export_editor_disable; } }
        /// <summary>
        /// Cancel is a Normal and Hover pair backed by the resources named concel_editor.
        /// </summary>
        public Image EditorCancelNormal { get { return Resource.ResourceEditor.concel_editor_normal; } }
        public Image EditorCancelHover { get { return Resource.ResourceEditor.concel_editor_hover; } }
        /// <summary>
        /// EditorLoadFileNormal and EditorLoadFileHover return load_file_normal and
        /// load_file_hover, which are separate from EditorLoadFile, which returns load_file_editor.
        /// </summary>
        public Image EditorLoadFileNormal { get { return Resource.ResourceEditor.load_file_normal; } }
        public Image EditorLoadFileHover { get { return Resource.ResourceEditor.load_file_hover; } }
        public Image EditorSaveAsNormal { get { return Resource.ResourceEditor.saveas_normal; } }
        public Image EditorSaveAsHover { get { return Resource.ResourceEditor.saveas_hover; } }
        public Image EditorCloseNormal { get { return Resource.ResourceEditor.close_normal; } }
        public Image EditorCloseHover { get { return Resource.ResourceEditor.close_hover; } }
        /// <summary>
        /// The cut, copy, paste, delete, reduce, select and invert commands are Normal and Hover
        /// pairs, one pair of ResourceEditor images per command.
        /// </summary>
        public Image EditorCutNormal { get { return Resource.ResourceEditor.cut_normal; } }
        public Image EditorCutHover { get { return Resource.ResourceEditor.cut_hover; } }
        public Image EditorCopyNormal { get { return Resource.ResourceEditor.copy_normal; } }
        public Image EditorCopyHover { get { return Resource.ResourceEditor.copy_hover; } }
        public Image EditorPasteAppendNormal { get { return Resource.ResourceEditor.pasteappend_normal; } }
        public Image EditorPasteAppendHover { get { return Resource.ResourceEditor.pasteappend_hover; } }
        public Image EditorPasteInsertNormal { get { return Resource.ResourceEditor.pasteinsert_normal; } }
        public Image EditorPasteInsertHover { get { return Resource.ResourceEditor.pasteinsert_hover; } }
        public Image EditorPasteMixNormal { get { return Resource.ResourceEditor.pastemix_normal; } }
        public Image EditorPasteMixHover { get { return Resource.ResourceEditor.pastemix_hover; } }
        public Image EditorDeleteSelNormal { get { return Resource.ResourceEditor.deleteselection_normal; } }
        public Image EditorDeleteSelHover { get { return Resource.ResourceEditor.deleteselection_hover; } }
        public Image EditorReduceToSelNormal { get { return Resource.ResourceEditor.reducetoselection_normal; } }
        public Image EditorReduceToSelHover { get { return Resource.ResourceEditor.reducetoselection_hover; } }
        public Image EditorSelectAllNormal { get { return Resource.ResourceEditor.selectall_normal; } }
        public Image EditorSelectAllHover { get { return Resource.ResourceEditor.selectall_hover; } }
        public Image EditorInvertSelNormal { get { return Resource.ResourceEditor.invertselection_normal; } }
        public Image EditorInvertSelHover { get { return Resource.ResourceEditor.invertselection_hover; } }
        public Image EditorInsertSilenceNormal { get { return Resource.ResourceEditor.load_file_normal; } }
        public Image EditorInsertSilenceSelHover { get { return Resource.ResourceEditor.load_file_hover; } }
        /// <summary>
        /// Append, insert, mix and overwrite sound are each a Normal and Hover pair with their own
        /// resources.
        /// </summary>
        public Image EditorAppendSoundNormal { get { return Resource.ResourceEditor.appendsoundfile_normal; } }
        public Image EditorAppendSoundHover { get { return Resource.ResourceEditor.appendsoundfile_hover; } }
        public Image EditorInsertSoundNormal { get { return Resource.ResourceEditor.insertsoundfile_normal; } }
        public Image EditorInsertSoundHover { get { return Resource.ResourceEditor.insertsoundfile_hover; } }
        public Image EditorMixSoundNormal { get { return Resource.ResourceEditor.mixsoundfile_normal; } }
        public Image EditorMixSoundHover { get { return Resource.ResourceEditor.mixsoundfile_hover; } }
        public Image EditorOverwriteSoundNormal { get { return Resource.ResourceEditor.overwritewithsoundfile_normal; } }
        public Image EditorOverwriteSoundHover { get { return Resource.ResourceEditor.overwritewithsoundfile_hover; } }
        /// <summary>
        /// Zoom-to-selection reads the resources named zooltoselection, and zoom-to-full-wave reads
        /// zoomtofullwave.
        /// </summary>
        public Image EditorZoomToSelectionNormal { get { return Resource.ResourceEditor.zooltoselection_normal; } }
        public Image EditorZoomToSelectionHover { get { return Resource.ResourceEditor.zooltoselection_hover; } }
        public Image EditorZoomToFullWaveNormal { get { return Resource.ResourceEditor.zoomtofullwave_normal; } }
        public Image EditorZoomToFullWaveHover { get { return Resource.ResourceEditor.zoomtofullwave_hover; } }
        /// <summary>
        /// How-to-use is a Normal and Hover pair, the last of the editor images.
        /// </summary>
        public Image EditorHowToUseNormal { get { return Resource.ResourceEditor.howtouse_normal; } }
        public Image EditorHowToUseHover { get { return Resource.ResourceEditor.howtouse_hover; } }

        // logo
        public Image Logo18 { get { return Resource.ResourceCustom.logo36; } }

        //content menu
        public Image ContentMenuAddToiTunesNormal { get { return Resource.ResourceCustom.right_addtoituns_normal; } }
        /// <summary>
        /// Context-menu images are Normal and Hover pairs from the right resources in
        /// ResourceCustom. Select-all is the exception: it returns ResourceEditor's selectall
        /// images, the same ones EditorSelectAllNormal and EditorSelectAllHover return.
        /// </summary>
        public Image ContentMenuAddToiTunesHover { get { return Resource.ResourceCustom.right_addtoituns_hover; } }
        public Image ContentMenuConvertNormal { get { return Resource.ResourceCustom.right_convert_normal; } }
        public Image ContentMenuConvertHover { get { return Resource.ResourceCustom.right_convert_hover; } }
        public Image ContentMenuDeleteNormal { get { return Resource.ResourceCustom.right_delete_normal; } }
        public Image ContentMenuDeleteHover { get { return Resource.ResourceCustom.right_delete_hover; } }
        public Image ContentMenuEditNormal { get { return Resource.ResourceCustom.right_edit_normal; } }
        public Image ContentMenuEditHover { get { return Resource.ResourceCustom.right_edit_hover; } }
        public Image ContentMenuEditNameNormal { get { return Resource.ResourceCustom.right_editname_normal; } }
        public Image ContentMenuEditNameHover { get { return Resource.ResourceCustom.right_editname_hover; } }
        public Image ContentMenuIdentifyNormal { get { return Resource.ResourceCustom.right_identify_normal; } }
        public Image ContentMenuIdentifyHover { get { return Resource.ResourceCustom.right_identify_hover; } }
        public Image ContentMenuOpenFolderNormal { get { return Resource.ResourceCustom.right_openfolder_normal; } }
        public Image ContentMenuOpenFolderHover { get { return Resource.ResourceCustom.right_openfolder_hover; } }
        public Image ContentMenuPlayNormal { get { return Resource.ResourceCustom.right_play_normal; } }
        public Image ContentMenuPlayHover { get { return Resource.ResourceCustom.right_play_hover; } }
        public Image ContentMenuRemoveNormal { get { return Resource.ResourceCustom.right_remove_normal; } }
        public Image ContentMenuRemoveHover { get { return Resource.ResourceCustom.right_remove_hover; } }
        public Image ContentMenuSelectAllNormal { get { return Resource.ResourceEditor.selectall_normal; } }
        public Image ContentMenuSelectAllHover { get { return Resource.ResourceEditor.selectall_hover; } }
        public Image ContentMenuAddLocalMusicNormal { get { return Resource.ResourceCustom.right_addlocalmusic; } }
        public Image ContentMenuAddLocalMusicHover { get { return Resource.ResourceCustom.right_addlocalmusic_hover; } }
        /// <summary>
        /// Add-to-download, add-to-favourite, start, stop and record are also Normal and Hover
        /// pairs, each backed by its own pair of right resources.
        /// </summary>
        public Image ContentMenuAddToDownloadNormal { get { return Resource.ResourceCustom.right_addtodownload; } }
        public Image ContentMenuAddToDownloadHover { get { return Resource.ResourceCustom.right_addtodownload_hover; } }
        public Image ContentMenuAddToFavoriteNormal { get { return Resource.ResourceCustom.right_addtofavorit; } }
        public Image ContentMenuAddToFavoriteHover { get { return Resource.ResourceCustom.right_addtofavorit_hover; } }
        public Image ContentMenuStartNormal { get { return Resource.ResourceCustom.right_start; } }
        public Image ContentMenuStartHover { get { return Resource.ResourceCustom.right_start_hover; } }
        public Image ContentMenuStopNormal { get { return Resource.ResourceCustom.right_stop; } }
        public Image ContentMenuStopHover { get { return Resource.ResourceCustom.right_stop_hover; } }
        public Image ContentMenuRecordNormal { get { return Resource.ResourceCustom.right_recorder; } }
        public Image ContentMenuRecordHover { get { return Resource.ResourceCustom.right_recorder_hover; } }

        // music index
        public Image PlayMusicIndexNormal { get { return Resource.ResourceCustom.play_music_index_normal; } }
        /// <summary>
        /// Play and stop for the music index are Normal, Hover, Down triples with distinct
        /// resources.
        /// </summary>
        public Image PlayMusicIndexHover { get { return Resource.ResourceCustom.play_music_index_hover; } }
        public Image PlayMusicIndexDown { get { return Resource.ResourceCustom.play_music_index_down; } }
        public Image StopMusicIndexNormal { get { return Resource.ResourceCustom.stop_music_index_normal; } }
        public Image StopMusicIndexHover { get { return Resource.ResourceCustom.stop_music_index_hover; } }
        public Image StopMusicIndexDown { get { return Resource.ResourceCustom.stop_music_index_down; } }

        // task item
        public Image TaskItemStop { get { return Resource.ResourceCustom.task_item_stop; } }
        /// <summary>
        /// The task item's stop and delete are single images with no state variants.
        /// </summary>
        public Image TaskItemDelete { get { return Resource.ResourceCustom.task_item_delete; } }

        // video convert
        public Image VideoConvertMusic { get { return Resource.ResourceCustom.video_convert_music; } }

        // identify
        public Image IdentifyIdenfying { get { return Resource.ResourceCustom.download_origi; } }
        /// <summary>
        /// Identify states reuse shared status images: succeed returns itunes_ok like
        /// iTunesFinished and ConvertFinished, failed returns the shared error image, and waiting
        /// returns the shared wait image. The identifying state returns download_origi.
        /// </summary>
        public Image IdentifySucceed { get { return Resource.ResourceCustom.itunes_ok; } }
        public Image IdentifyFailed { get { return Resource.ResourceCustom.error; } }
        public Image IdentifyWaiting { get { return Resource.ResourceCustom.wait; } }

        // menu id3
        public Image MenuID3EditorNormal { get { return Resource.ResourceCustom.id3edit; } }
        /// <summary>
        /// The ID3 editor and identify menu entries are Normal and Hover pairs.
        /// </summary>
        public Image MenuID3EditorHover { get { return Resource.ResourceCustom.id3edit_hover; } }
        public Image MenuID3IdentifyNormal { get { return Resource.ResourceCustom.id3; } }
        public Image MenuID3IdentifyHover { get { return Resource.ResourceCustom.id3_hover; } }

        // id3
        public Image ID3ImageAddNormal { get { return Resource.ResourceCustom.id3_add; } }
        /// <summary>
        /// Adding and clearing the ID3 image are Normal, Hover, Down triples with distinct
        /// resources.
        /// </summary>
        public Image ID3ImageAddHover { get { return Resource.ResourceCustom.id3_add_hover; } }
        public Image ID3ImageAddDown { get { return Resource.ResourceCustom.id3_add_down; } }
        public Image ID3ImageClearNormal { get { return Resource.ResourceCustom.id3_clear; } }
        public Image ID3ImageClearHover { get { return Resource.ResourceCustom.id3_clear_hover; } }
        public Image ID3ImageClearDown { get { return Resource.ResourceCustom.id3_clear_down; } }

        // pages and menu items of the main window
        public Image LeftAudioToTextNormal { get { return Resource.ResourceCustom.audiototext_left_normal; } }
        public Image LeftAudioToTextHover { get { return Resource.ResourceCustom.audiototext_left_hover; } }
        public Image LeftTextToAudioNormal { get { return Resource.ResourceCustom.texttoaudio_left_normal; } }
        public Image LeftTextToAudioHover { get { return Resource.ResourceCustom.texttoaudio_left_hover; } }
        public Image MenuCDBurnerNormal { get { return Resource.ResourceCustom.cdburner; } }
        public Image MenuCDBurnerHover { get { return Resource.ResourceCustom.cdburner_hover; } }
        public Image MenuCDRipperNormal { get { return Resource.ResourceCustom.cdripper; } }
        public Image MenuCDRipperHover { get { return Resource.ResourceCustom.cdripper_hover; } }
        public Image UserGuideNormal { get { return Resource.ResourceCustom.user_guide; } }
        public Image UserGuideHover { get { return Resource.ResourceCustom.user_guide_hover; } }
        public Image ForumNormal { get { return Resource.ResourceCustom.forum; } }
        public Image ForumHover { get { return Resource.ResourceCustom.forum_hover; } }
        public Image PurchaseNormal { get { return Resource.ResourceCustom.purchase_normal; } }
        public Image PurchaseHover { get { return Resource.ResourceCustom.purchase_hover; } }
        public Image PurchaseDown { get { return Resource.ResourceCustom.purchase_down; } }

        // icon
        public Icon AppIcon { get { return Resource.ResourceCustom.audio_recorder; } }
        /// <summary>
        /// The last four getters return System.Drawing.Icon, not Image: AppIcon, RecordingIcon,
        /// PausedIcon and FeedbackIcon read audio_recorder, logo_fresh, logo_stop and feedback. An
        /// Icon does not derive from Image, so these getters cannot be used where an Image is
        /// expected.
        /// </summary>
        public Icon RecordingIcon { get { return Resource.ResourceCustom.logo_fresh; } }
        public Icon PausedIcon { get { return Resource.ResourceCustom.logo_stop; } }
        public Icon FeedbackIcon { get { return Resource.ResourceCustom.feedback; } }
        #endregion
    }
}
