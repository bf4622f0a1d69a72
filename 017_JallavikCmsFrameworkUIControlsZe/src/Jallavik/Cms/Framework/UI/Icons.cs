/*
 * Maps a fixed set of icon names to CSS class strings and resolves them at run time. Each
 * ThemeRollerIcons member carries a DescriptionAttribute holding its ui-icon class name.
 * GetIconClass reads that attribute by reflection from whatever enum value it is given. An enum
 * member without a DescriptionAttribute comes back as its own name. Nothing is stored between
 * calls, so the lookup has no required call order.
 */
namespace Jallavik.Cms.Framework.UI
{
    #region using
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Reflection;
    #endregion using

    public static class Icons
    {
        #region "ThemeRoller Icons"
        /// <summary>
        /// Members take implicit values from 0 in declared order, None being 0 and CaratNorth 1, so
        /// inserting a member shifts the number of every later one; the class text comes from the
        /// attribute, so renaming a member does not change what GetIconClass returns for it.
        /// </summary>
        public enum ThemeRollerIcons
        {
            /// <summary>
            /// None carries a null description, so GetIconClass returns null for it rather than the
            /// text None, because the attribute is present and the Length check passes.
            /// </summary>
            [Description(null)]
            None,
            /// <summary>
            /// One-way carets use -1- followed by a compass abbreviation; the two-way members use
            /// -2- with both ends, as n-s or e-w.
            /// </summary>
            [Description("ui-icon-carat-1-n")]
            CaratNorth,
            [Description("ui-icon-carat-1-ne")]
            CaratNorthEast,
            [Description("ui-icon-carat-1-e")]
            CaratEast,
            [Description("ui-icon-carat-1-se")]
            CaratSouthEast,
            [Description("ui-icon-carat-1-s")]
            CaratSouth,
            [Description("ui-icon-carat-1-sw")]
            CaratSouthWest,
            [Description("ui-icon-carat-1-w")]
            CaratWest,
            [Description("ui-icon-carat-1-nw")]
            CaratNorthWest,
            [Description("ui-icon-carat-2-n-s")]
            CaratNorthSouth,
            [Description("ui-icon-carat-2-e-w")]
            CaratEastWest,
            /// <summary>
            /// Triangle maps to the -1-n class, the north member of this group, in the same slot
            /// CaratNorth fills above.
            /// </summary>
            [Description("ui-icon-triangle-1-n")]
            Triangle,
            [Description("ui-icon-triangle-1-ne")]
            TriangleNorthEast,
            [Description("ui-icon-triangle-1-e")]
            TriangleEast,
            [Description("ui-icon-triangle-1-se")]
            TriangleSouthEast,
            [Description("ui-icon-triangle-1-s")]
            TriangleSouth,
            [Description("ui-icon-triangle-1-sw")]
            TriangleSouthWest,
            [Description("ui-icon-triangle-1-w")]
            TriangleWest,
            [Description("ui-icon-triangle-1-nw")]
            TriangleNorthWest,
            [Description("ui-icon-triangle-2-n-s")]
            TriangleNorthSouth,
            [Description("ui-icon-triangle-2-e-w")]
            TriangleEastWest,
            /// <summary>
            /// Two-way arrows add the diagonals ne-sw and se-nw, which the caret and triangle
            /// groups do not have.
            /// </summary>
            [Description("ui-icon-arrow-1-n")]
            ArrowNorth,
            [Description("ui-icon-arrow-1-ne")]
            ArrowNorthEast,
            [Description("ui-icon-arrow-1-e")]
            ArrowEast,
            [Description("ui-icon-arrow-1-se")]
            ArrowSouthEast,
            [Description("ui-icon-arrow-1-s")]
            ArrowSouth,
            [Description("ui-icon-arrow-1-sw")]
            ArrowSouthWest,
            [Description("ui-icon-arrow-1-w")]
            ArrowWest,
            [Description("ui-icon-arrow-1-nw")]
            ArrowNorthWest,
            [Description("ui-icon-arrow-2-n-s")]
            ArrowNorthSouth,
            [Description("ui-icon-arrow-2-ne-sw")]
            ArrowNorthEastSouthWest,
            [Description("ui-icon-arrow-2-e-w")]
            ArrowEastWest,
            [Description("ui-icon-arrow-2-se-nw")]
            ArrowSouthEastNorthWest,
            /// <summary>
            /// Stop variants cover only the four cardinal directions, here and in the thick stop
            /// group below.
            /// </summary>
            [Description("ui-icon-arrowstop-1-n")]
            ArrowStopNorth,
            [Description("ui-icon-arrowstop-1-e")]
            ArrowStopEast,
            [Description("ui-icon-arrowstop-1-s")]
            ArrowStopSouth,
            [Description("ui-icon-arrowstop-1-w")]
            ArrowStopWest,
            /// <summary>
            /// Thick arrows repeat the plain arrow set member for member, with thick added to each
            /// class name.
            /// </summary>
            [Description("ui-icon-arrowthick-1-n")]
            ArrowThickNorth,
            [Description("ui-icon-arrowthick-1-ne")]
            ArrowThickNorthEast,
            [Description("ui-icon-arrowthick-1-e")]
            ArrowThickEast,
            [Description("ui-icon-arrowthick-1-se")]
            ArrowThickSouthEast,
            [Description("ui-icon-arrowthick-1-s")]
            ArrowThickSouth,
            [Description("ui-icon-arrowthick-1-sw")]
            ArrowThickSouthWest,
            [Description("ui-icon-arrowthick-1-w")]
            ArrowThickWest,
            [Description("ui-icon-arrowthick-1-nw")]
            ArrowThickNorthWest,
            [Description("ui-icon-arrowthick-2-n-s")]
            ArrowThickNorthSouth,
            [Description("ui-icon-arrowthick-2-ne-sw")]
            ArrowThickNorthEastSouthWest,
            [Description("ui-icon-arrowthick-2-e-w")]
            ArrowThickEastWest,
            [Description("ui-icon-arrowthick-2-se-nw")]
            ArrowThickSouthEastNorthWest,
            [Description("ui-icon-arrowthickstop-1-n")]
            ArrowThickStopNorth,
            [Description("ui-icon-arrowthickstop-1-e")]
            ArrowThickStopEast,
            [Description("ui-icon-arrowthickstop-1-s")]
            ArrowThickStopSouth,
            [Description("ui-icon-arrowthickstop-1-w")]
            ArrowThickStopWest,
            /// <summary>
            /// The return and refresh groups list west first, then north, east and south, unlike
            /// the clockwise-from-north order of the arrow groups above.
            /// </summary>
            [Description("ui-icon-arrowreturnthick-1-w")]
            ArrowReturnThickWest,
            [Description("ui-icon-arrowreturnthick-1-n")]
            ArrowReturnThickNorth,
            [Description("ui-icon-arrowreturnthick-1-e")]
            ArrowReturnThickEast,
            [Description("ui-icon-arrowreturnthick-1-s")]
            ArrowReturnThickSouth,
            [Description("ui-icon-arrowreturn-1-w")]
            ArrowReturnWest,
            [Description("ui-icon-arrowreturn-1-n")]
            ArrowReturnNorth,
            [Description("ui-icon-arrowreturn-1-e")]
            ArrowReturnEast,
            [Description("ui-icon-arrowreturn-1-s")]
            ArrowReturnSouth,
            [Description("ui-icon-arrowrefresh-1-w")]
            ArrowRefreshWest,
            [Description("ui-icon-arrowrefresh-1-n")]
            ArrowRefreshNorth,
            [Description("ui-icon-arrowrefresh-1-e")]
            ArrowRefreshEast,
            [Description("ui-icon-arrowrefresh-1-s")]
            ArrowRefreshSouth,
            [Description("ui-icon-arrow-4")]
            ArrowFour,
            [Description("ui-icon-arrow-4-diag")]
            ArrowDiag,
            /// <summary>
            /// From here on most members are single icons without direction, each named after its
            /// class text in Pascal case, as extlink becomes ExtLink.
            /// </summary>
            [Description("ui-icon-extlink")]
            ExtLink,
            [Description("ui-icon-newwin")]
            NewWin,
            [Description("ui-icon-refresh")]
            Refresh,
            [Description("ui-icon-shuffle")]
            Shuffle,
            [Description("ui-icon-transfer-e-w")]
            TransferEastWest,
            [Description("ui-icon-transferthick-e-w")]
            TransferThickEastWest,
            [Description("ui-icon-folder-collapsed")]
            FolderCollapsed,
            [Description("ui-icon-folder-open")]
            FolderOpen,
            [Description("ui-icon-document")]
            Document,
            [Description("ui-icon-document-b")]
            DocumentB,
            [Description("ui-icon-note")]
            Note,
            [Description("ui-icon-mail-closed")]
            MailClosed,
            [Description("ui-icon-mail-open")]
            MailOpen,
            [Description("ui-icon-suitcase")]
            SuitCase,
            [Description("ui-icon-comment")]
            Comment,
            [Description("ui-icon-person")]
            Person,
            [Description("ui-icon-print")]
            Print,
            [Description("ui-icon-trash")]
            Trash,
            [Description("ui-icon-locked")]
            Locked,
            [Description("ui-icon-unlocked")]
            Unlocked,
            [Description("ui-icon-bookmark")]
            Bookmark,
            [Description("ui-icon-tag")]
            Tag,
            [Description("ui-icon-home")]
            Home,
            [Description("ui-icon-flag")]
            Flag,
            [Description("ui-icon-calculator")]
            Calculator,
            [Description("ui-icon-cart")]
            Cart,
            [Description("ui-icon-pencil")]
            Pencil,
            [Description("ui-icon-clock")]
            Clock,
            [Description("ui-icon-disk")]
            Disk,
            [Description("ui-icon-calendar")]
            Calendar,
            [Description("ui-icon-zoomin")]
            ZoomIn,
            [Description("ui-icon-zoomout")]
            ZoomOut,
            [Description("ui-icon-search")]
            Search,
            [Description("ui-icon-wrench")]
            Wrench,
            [Description("ui-icon-gear")]
            Gear,
            [Description("ui-icon-heart")]
            Heart,
            [Description("ui-icon-star")]
            Star,
            [Description("ui-icon-link")]
            Link,
            [Description("ui-icon-cancel")]
            Cancel,
            [Description("ui-icon-plus")]
            Plus,
            [Description("ui-icon-plusthick")]
            PlusThick,
            [Description("ui-icon-minus")]
            Minus,
            [Description("ui-icon-minusthick")]
            MinusThick,
            [Description("ui-icon-close")]
            Close,
            [Description("ui-icon-closethick")]
            CloseThick,
            [Description("ui-icon-key")]
            Key,
            [Description("ui-icon-lightbulb")]
            Lightbulb,
            [Description("ui-icon-scissors")]
            Scissors,
            [Description("ui-icon-clipboard")]
            Clipboard,
            [Description("ui-icon-copy")]
            Copy,
            [Description("ui-icon-contact")]
            Contact,
            [Description("ui-icon-image")]
            Image,
            [Description("ui-icon-video")]
            Video,
            [Description("ui-icon-script")]
            Script,
            [Description("ui-icon-alert")]
            Alert,
            [Description("ui-icon-info")]
            Info,
            [Description("ui-icon-notice")]
            Notice,
            [Description("ui-icon-help")]
            Help,
            [Description("ui-icon-check")]
            Check,
            [Description("ui-icon-bullet")]
            Bullet,
            /// <summary>
            /// RadioOff and RadioOn, like MailClosed and MailOpen or Locked and Unlocked, are
            /// paired states that differ only in the last part of the class name.
            /// </summary>
            [Description("ui-icon-radio-off")]
            RadioOff,
            [Description("ui-icon-radio-on")]
            RadioOn,
            /// <summary>
            /// Pins exist only for west and south.
            /// </summary>
            [Description("ui-icon-pin-w")]
            PinWest,
            [Description("ui-icon-pin-s")]
            PinSouth,
            [Description("ui-icon-play")]
            Play,
            [Description("ui-icon-pause")]
            Pause,
            [Description("ui-icon-seek-next")]
            SeekNext,
            [Description("ui-icon-seek-prev")]
            SeekPrevious,
            [Description("ui-icon-seek-end")]
            SeekEnd,
            [Description("ui-icon-seek-first")]
            SeekFirst,
            [Description("ui-icon-stop")]
            Stop,
            [Description("ui-icon-eject")]
            Eject,
            [Description("ui-icon-volume-off")]
            VolumeOff,
            [Description("ui-icon-volume-on")]
            VolumeOn,
            [Description("ui-icon-power")]
            Power,
            [Description("ui-icon-signal-diag")]
            SignalDiagonal,
            [Description("ui-icon-signal")]
            Signal,
            /// <summary>
            /// Battery0 to Battery3 map to battery-0 through battery-3 by the digit in the name.
            /// </summary>
            [Description("ui-icon-battery-0")]
            Battery0,
            [Description("ui-icon-battery-1")]
            Battery1,
            [Description("ui-icon-battery-2")]
            Battery2,
            [Description("ui-icon-battery-3")]
            Battery3,
            /// <summary>
            /// Circle triangles and circle arrows use single-letter suffixes and are listed east,
            /// south, west, north.
            /// </summary>
            [Description("ui-icon-circle-plus")]
            CirclePlus,
            [Description("ui-icon-circle-minus")]
            CircleMinus,
            [Description("ui-icon-circle-close")]
            CircleClose,
            [Description("ui-icon-circle-triangle-e")]
            CircleTriangleEast,
            [Description("ui-icon-circle-triangle-s")]
            CircleTriangleSouth,
            [Description("ui-icon-circle-triangle-w")]
            CircleTriangleWest,
            [Description("ui-icon-circle-triangle-n")]
            CircleTriangleNorth,
            [Description("ui-icon-circle-arrow-e")]
            CircleArrowEast,
            [Description("ui-icon-circle-arrow-s")]
            CircleArrowSouth,
            [Description("ui-icon-circle-arrow-w")]
            CircleArrowWest,
            [Description("ui-icon-circle-arrow-n")]
            CircleArrowNorth,
            [Description("ui-icon-circle-zoomin")]
            CircleZoomIn,
            [Description("ui-icon-circle-zoomout")]
            CircleZoomOut,
            [Description("ui-icon-circle-check")]
            CircleCheck,
            /// <summary>
            /// The small circle and small square variants each offer only plus, minus and close.
            /// </summary>
            [Description("ui-icon-circlesmall-plus")]
            CircleSmallPlus,
            [Description("ui-icon-circlesmall-minus")]
            CircleSmallMinus,
            [Description("ui-icon-circlesmall-close")]
            CircleSmallClose,
            [Description("ui-icon-squaresmall-plus")]
            SquareSmallPlus,
            [Description("ui-icon-squaresmall-minus")]
            SquareSmallMinus,
            [Description("ui-icon-squaresmall-close")]
            SquareSmallClose,
            [Description("ui-icon-grip-dotted-vertical")]
            GripDottedVertical,
            [Description("ui-icon-grip-dotted-horizontal")]
            GripDottedHorizontal,
            [Description("ui-icon-grip-solid-vertical")]
            GripSolidVertical,
            [Description("ui-icon-grip-solid-horizontal")]
            GripSolidHorizontal,
            /// <summary>
            /// Note the class text gripsmall-diagonal-se joins grip and small, while the member
            /// below uses grip-diagonal-se.
            /// </summary>
            [Description("ui-icon-gripsmall-diagonal-se")]
            GripSmallDiagonalSouthEast,
            /// <summary>
            /// Last member and so the highest implicit value; adding new members after it leaves
            /// every existing number unchanged.
            /// </summary>
            [Description("ui-icon-grip-diagonal-se")]
            GripDiagonalSouthEast
        }
        #endregion

        #region "Static Methods"
        /// <summary>
        /// Resolves an enum value to its class text. For CaratNorth, ToString gives CaratNorth,
        /// GetField finds that field, and its DescriptionAttribute yields ui-icon-carat-1-n. Any
        /// enum type is accepted, not only ThemeRollerIcons.
        /// </summary>
        public static string GetIconClass(Enum iconClass)
        {
            // A value matching no single member, such as (ThemeRollerIcons)999, whose ToString is
            // 999, finds no field, so the next line throws NullReferenceException; a null argument
            // throws already at GetType.
            var fieldInfo = iconClass.GetType().GetField(iconClass.ToString());
            // Passing DescriptionAttribute as the filter makes the returned array castable to
            // DescriptionAttribute[].
            var descriptionAttributes = (DescriptionAttribute[])fieldInfo.GetCustomAttributes(typeof(DescriptionAttribute), false);
            // Without the attribute the member name is returned, so an enum without descriptions
            // such as DayOfWeek.Monday gives Monday.
            return (descriptionAttributes.Length > 0) ? descriptionAttributes[0].Description : iconClass.ToString();
        }
        #endregion
    }
}
