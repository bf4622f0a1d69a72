/*
 * Holds CSS class names used with the RadScheduler markup, as compile-time string constants with
 * no behavior. Top-level constants cover views, headers, hour and all-day grids, content cells,
 * appointments, navigation arrows and the date picker. The nested AdvancedForm class groups the
 * names for the advanced insert and edit form. The class has no access modifier, so it is internal
 * to this assembly.
 */
namespace Jallavik.Cms.Controls.WebCalendarForms
{
    using global::Telerik.Web.UI;

    class SchedulerStyles
    {
        /// <summary>
        /// Class for the column of the current day; TodayCssClass further down is a separate name.
        /// </summary>
        public const string TodayColumnCssClass = "rsTodayCol";
        public const string TimelineTableCssClass = "rsTimelineTable";
        public const string MainHeaderCssClass = "rsMainHeader";
        public const string ColumnHeaderCellCssClass = "rsColumnHeaderCell";
        /// <summary>
        /// Sub-header variants: plain, hidden and last each have their own class rather than a
        /// shared modifier.
        /// </summary>
        public const string SubheaderCssClass = "rsSubHeader";
        public const string SubheaderHiddenCssClass = "rsSubHeaderHidden";
        public const string SubheaderLastCssClass = "rsSubHeaderLast";
        /// <summary>
        /// A few names here and below, such as ContentContainerCell, ColumnHeaderTable and TopWrap,
        /// drop the CssClass suffix but hold class names all the same.
        /// </summary>
        public const string ContentContainerCell = "rsContentContainerCell";
        public const string DefaultHeightCssClass = "rsDefaultHeight";
        /// <summary>
        /// One class for each scheduler view: day, week, month and timeline.
        /// </summary>
        public const string DayViewCssClass = "rsDayView";
        public const string WeekViewCssClass = "rsWeekView";
        public const string MonthViewCssClass = "rsMonthView";
        public const string TimelineViewCssClass = "rsTimelineView";
        /// <summary>
        /// First and last markers for rows; FirstCellCssClass and LastCellCssClass below do the
        /// same for cells.
        /// </summary>
        public const string FirstRowCssClass = "rsFirstRow";
        public const string LastRowCssClass = "rsLastRow";
        public const string DateWrapCssClass = "rsDateWrap";
        public const string LastWrapCssClass = "rsLastWrap";
        /// <summary>
        /// Column header cells: first, spacer, last spacer and last each carry a distinct class.
        /// </summary>
        public const string ColumnHeaderFirstCellCssClass = "rsColumnHeaderFirstCell";
        public const string ColumnHeaderSpacerCellCssClass = "rsColumnHeaderSpacerCell";
        public const string ColumnHeaderLastSpacerCellCssClass = "rsColumnHeaderLastSpacerCell";
        public const string ColumnHeaderLastCellCssClass = "rsColumnHeaderLastCell";
        public const string ColumnHeaderTable = "rsColumnHeaderTable";
        public const string ColumnHeaderCssClass = "rsColumnHeader";
        public const string AdvInputCssClass = "rsAdvInput";
        /// <summary>
        /// Hour-grid and all-day-area classes; the all-day table has its own first and last cell
        /// classes.
        /// </summary>
        public const string HoursContentCssClass = "rsHoursContent";
        public const string HoursWrapperCssClass = "rsHoursWrapper";
        public const string AllDayCellCssClass = "rsAllDayCell";
        public const string WorkHourCssClass = "rsWorkHour";
        public const string AlternateHourCssClass = "rsAltHour";
        public const string AllDayRowCssClass = "rsAllDayRow";
        public const string AllDayTableCssClass = "rsAllDayTable";
        public const string AllDayLastCellCssClass = "rsAllDayLastCell";
        public const string AllDayFirstCellCssClass = "rsAllDayFirstCell";
        public const string HoursTableCssClass = "rsHoursTable";
        /// <summary>
        /// Content grid classes, from the content container down to the single cell and its
        /// wrapper.
        /// </summary>
        public const string ContentCssClass = "rsContent";
        public const string ContentTableCssClass = "rsContentTable";
        public const string ContentCellCssClass = "rsCell";
        public const string ContentWrapperCssClass = "rsWrap";
        public const string FirstCellCssClass = "rsFirstCell";
        public const string LastCellCssClass = "rsLastCell";
        public const string AmPmWrapperCssClass = "rsAmPm";
        /// <summary>
        /// Appointment element classes; AppointmentExpandCssClass holds rsAptResize, so its name
        /// and value differ.
        /// </summary>
        public const string AppointmentCssClass = "rsApt";
        public const string AppointmentWrapCssClass = "rsAptWrap";
        public const string AppointmentInnerWrapCssClass = "rsAptIn";
        public const string AppointmentBottomCssClass = "rsAptBottom";
        public const string AppointmentExpandCssClass = "rsAptResize";
        public const string RowCssClass = "rsRow";
        public const string AllDayContentCssClass = "rsAllDay";
        public const string AlternatingRowCssClass = "rsAltRow";
        public const string RowHeaderCssClass = "rsRowHeader";
        public const string HeaderCssClass = "rsHeader";
        /// <summary>
        /// Previous, current and next day markers.
        /// </summary>
        public const string PreviousDayCssClass = "rsPrevDay";
        public const string TodayCssClass = "rsToday";
        public const string NextDayCssClass = "rsNextDay";
        public const string SelectedViewCssClass = "rsSelected";
        public const string AppointmentContentCssClass = "rsAptContent";
        public const string AppointmentDeleteCssClass = "rsAptDelete";
        /// <summary>
        /// Two arrow sets, each with top, bottom, left and right; the W-prefixed set uses distinct
        /// rsW classes.
        /// </summary>
        public const string ArrowTopCssClass = "rsArrowTop";
        public const string ArrowBottomCssClass = "rsArrowBottom";
        public const string ArrowLeftCssClass = "rsArrowLeft";
        public const string ArrowRightCssClass = "rsArrowRight";
        public const string WArrowTopCssClass = "rsWArrowTop";
        public const string WArrowBottomCssClass = "rsWArrowBottom";
        public const string WArrowLeftCssClass = "rsWArrowLeft";
        public const string WArrowRightCssClass = "rsWArrowRight";
        /// <summary>
        /// Date picker classes for its wrapper, activator and popup button.
        /// </summary>
        public const string DatePickerWrapperCssClass = "rsDatePickerWrapper";
        public const string DatePickerActivatorCssClass = "rsDatePickerActivator";
        public const string DatePickerPopupButtonCssClass = "rsDatePickerPopupButton";
        public const string OverflowExpand = "rsOverflowExpand";
        public const string TopWrap = "rsTopWrap";
        public const string VerticalHeaderSized = "rsVerticalHeaderSized";

        /// <summary>
        /// Names for the advanced insert and edit form, reached as SchedulerStyles.AdvancedForm
        /// followed by the constant name.
        /// </summary>
        public static class AdvancedForm
        {
            public const string ValidatorMessage = "rsValidatorMsg";
            public const string ResetExceptions = "rsAdvResetExceptions";

            public const string OptionsScrollWrapper = "rsAdvOptionsScroll";
            public const string OptionsPanel = "rsAdvOptionsPanel";

            /// <summary>
            /// Date and time input classes; the all-day checkbox wrapper is kept separate from the
            /// general checkbox wrapper.
            /// </summary>
            public const string TimePickerWrapper = "rsTimePick";
            public const string TimePickersList = "rsTimePickers";
            public const string AllDayCheckboxWrapper = "rsAllDayWrapper"; //needed for allday event only template
            public const string CheckBoxWrapper = "rsAdvChkWrap";
            public const string DatePicker = "rsAdvDatePicker";
            public const string TimePicker = "rsAdvTimePicker";

            public const string RecurrenceOptionList = "rsRecurrenceOptionList";
            public const string PatternPanel = "rsAdvPatternPanel";
            /// <summary>
            /// Each per-frequency panel value holds two classes separated by a space, so applying
            /// one also applies rsAdvPatternPanel, the same value as PatternPanel.
            /// </summary>
            public const string HourlyPanel = "rsAdvHourly rsAdvPatternPanel";
            public const string DailyPanel = "rsAdvDaily rsAdvPatternPanel";
            public const string WeeklyPanel = "rsAdvWeekly rsAdvPatternPanel";
            public const string MonthlyPanel = "rsAdvMonthly rsAdvPatternPanel";
            public const string YearlyPanel = "rsAdvYearly rsAdvPatternPanel";
            public const string RadioWrapper = "rsAdvRadio";
            public const string WeekdaysList = "rsAdvWeekly_WeekDays";
            public const string RecurrenceRange = "rsAdvRecurrenceRange";

            /// <summary>
            /// Classes for the resource and attribute control lists.
            /// </summary>
            public const string ResourceControlsList = "rsResourceControls";
            public const string AttributeControls = "rsAttributeControls";

            public const string ButtonWrapper = "rsAdvButtonWrapper";
            public const string SubmitAreaWrapper = "rsAdvancedSubmitArea";

            /// <summary>
            /// Layout containers of the form, from the outer edit wrapper down to the panels for
            /// basic, recurrence and additional controls.
            /// </summary>
            public const string AdvancedEditWrapper = "rsAdvancedEdit";
            public const string ContentWrapper = "rsAdvContentWrapper";
            public const string OptionsWrapper = "rsAdvOptions";
            public const string BasicControls = "rsAdvBasicControls";
            public const string RecurrencePatternsPanel = "rsAdvRecurrencePatterns";
            public const string RecurrenceRangePanel = "rsAdvRecurrenceRangePanel";
            public const string AdvancedControlsPanel = "rsAdvMoreControls";

            /// <summary>
            /// Cancel and close buttons have separate classes, rsAdvEditCancel and rsAdvEditClose.
            /// </summary>
            public const string CancelButton = "rsAdvEditCancel";

            /// <summary>
            /// Title bar, inner title, form wrapper and hidden form wrapper classes, plus the
            /// rsInvalid marker.
            /// </summary>
            public const string Invalid = "rsInvalid";
            public const string TitleBar = "rsAdvTitle";
            public const string TitleBarInner = "rsAdvInnerTitle";
            public const string FormWrapper = "rsAdvFormWrap";
            public const string HiddenFormWrapper = "rsHiddenAdvancedForm";
            public const string CloseButton = "rsAdvEditClose";
        }
    }
}
