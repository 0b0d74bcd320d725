using System;
using System.Globalization;

/// <summary>
/// Provides useful extension methods to C# DateTime objects.
/// </summary>
public static class DateExtensions
{
    /// <summary>
    /// Computes the calendar week of a given date.
    /// </summary>
    /// <param name="day">The <see cref="DateTime"/> of the day/week that should be
    /// computed.</param>
    /// <returns>The calendar week of the given <see cref="DateTime"/>.</returns>
    public static int GetCalendarWeek(DateTime day)
    {
        // Week 1 is the first week with at least four days in the new year, weeks start on Monday.
        // Only the calendar comes from the current culture, so late December can be week 1 and
        // early January week 52 or 53. GetWeekOfYear alone counts a Monday to Wednesday at the
        // end of December into the old year, so those days are moved to the Thursday of their week.
        var calendar = CultureInfo.CurrentCulture.Calendar;
        var weekday = calendar.GetDayOfWeek(day);
        if (weekday >= DayOfWeek.Monday && weekday <= DayOfWeek.Wednesday)
            day = day.AddDays(3);
        return calendar.GetWeekOfYear(
            day,
            CalendarWeekRule.FirstFourDayWeek,
            DayOfWeek.Monday);
    }

    /// <summary>
    /// Converts a given <see cref="DateTime"/> to the first day of the week.
    /// </summary>
    /// <param name="day">The <see cref="DateTime"/> of the day/week that should be
    /// converted.</param>
    /// <returns>The first day of the given <see cref="DateTime"/>.</returns>
    public static DateTime GetFirstDayOfWeek(DateTime day)
    {
        // Weeks always start on Monday here, whatever the culture says. For example, Sunday
        // 2024-03-10 maps back six days to Monday 2024-03-04.
        switch (day.DayOfWeek)
        {
            case DayOfWeek.Friday:
                {
                    // All branches use Date, so the time of day is dropped and the result is
                    // midnight.
                    return day.Date.AddDays(-4);
                }

            case DayOfWeek.Monday:
                {
                    return day.Date;
                }

            case DayOfWeek.Saturday:
                {
                    return day.Date.AddDays(-5);
                }

            case DayOfWeek.Sunday:
                {
                    return day.Date.AddDays(-6);
                }

            case DayOfWeek.Thursday:
                {
                    return day.Date.AddDays(-3);
                }

            case DayOfWeek.Tuesday:
                {
                    return day.Date.AddDays(-1);
                }

            case DayOfWeek.Wednesday:
                {
                    return day.Date.AddDays(-2);
                }

            // DayOfWeek has only seven values, so this is reached only by a cast outside that
            // range.
            default: // uh, we will never be here..
                {
                    return day.Date;
                }
        }
    }

    /// <summary>
    /// Converts a given <see cref="DateTime"/> to the last day of the week.
    /// </summary>
    /// <param name="day">The <see cref="DateTime"/> of the day/week that should be
    /// converted.</param>
    /// <returns>The last day of the given <see cref="DateTime"/>.</returns>
    public static DateTime GetLastDayOfWeek(DateTime day)
    {
        // The result is the Sunday six days after the Monday, at midnight, not at the end of that
        // day.
        var firstDayOfWeek = GetFirstDayOfWeek(day);
        return firstDayOfWeek.AddDays(6);
    }

    /// <summary>
    /// Gets the last day of the month.
    /// </summary>
    /// <param name="day">A <see cref="DateTime"/> object of the month that should be
    /// converted.</param>
    /// <returns>A <see cref="DateTime"/> object representing the last day of the
    /// given month.</returns>
    public static DateTime GetLastDayOfMonth(DateTime day)
    {
        // The time of day is dropped. For February 2024 DaysInMonth gives 29, so the result is
        // 2024-02-29.
        return new DateTime(day.Year, day.Month, DateTime.DaysInMonth(day.Year, day.Month));
    }

    /// <summary>
    /// Both ends are inclusive. Each step adds whole days to the start, so its time of day carries
    /// through.
    /// </summary>
    public static void IterateDateInterval(DateTime intervalStart, DateTime intervalEnd, Action<DateTime> action)
    {
        if (action == null)
        {
            return;
        }

        var date = intervalStart;
        // The do-while always runs the action once for intervalStart, even when intervalEnd is
        // earlier.
        do
        {
            action(date);
            date = date.AddDays(1);
        }
        while (date <= intervalEnd);
    }

    /// <summary>
    /// Scans forward at most six days from today to find a date with the wanted weekday, then
    /// formats its name in the current culture.
    /// </summary>
    public static string GetDayOfWeekName(this DayOfWeek day)
    {
        var date = DateTime.Today;
        while (date.DayOfWeek != day)
        {
            date = date.AddDays(1);
        }

        return date.ToString("dddd");
    }
    }
