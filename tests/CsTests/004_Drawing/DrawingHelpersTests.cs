/*
 * Checks the date, collection, property copy and rectangle slicing extension methods with small
 * fixed inputs whose results are worked out by hand.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Globalization;
using System.Threading;
using Xunit;

namespace CsTests.Drawing
{
    public class DateHelpersTests
    {
        [Fact]
        public void WeeksStartOnMondayAndEndOnSundayAtMidnight()
        {
            // 10 March 2024 is a Sunday, so its week runs from Monday 4 March. The time of day is
            // dropped from both ends.
            var sunday = new DateTime(2024, 3, 10, 15, 30, 0);
            Assert.Equal(new DateTime(2024, 3, 4), DateExtensions.GetFirstDayOfWeek(sunday));
            Assert.Equal(new DateTime(2024, 3, 10), DateExtensions.GetLastDayOfWeek(sunday));
            // 2024 is a leap year, so February ends on the 29th.
            Assert.Equal(new DateTime(2024, 2, 29), DateExtensions.GetLastDayOfMonth(new DateTime(2024, 2, 3)));
        }

        [Fact]
        public void CalendarWeekFollowsTheFourDayRule()
        {
            // The culture is set to the invariant one for these checks and put back in finally, so
            // later work on this thread keeps its own culture.
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            try
            {
                // 1 January 2021 is a Friday, leaving only three days of that week in 2021, so it
                // counts as week 53 of 2020. The week of Monday 30 December 2024 has five days in
                // 2025 and is therefore week 1.
                Assert.Equal(53, DateExtensions.GetCalendarWeek(new DateTime(2021, 1, 1)));
                Assert.Equal(1, DateExtensions.GetCalendarWeek(new DateTime(2024, 12, 30)));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void IntervalIteratesBothEndsInclusiveAndAtLeastOnce()
        {
            var days = new List<DateTime>();
            // 30 and 31 January plus 1 February: both ends count, giving three calls.
            DateExtensions.IterateDateInterval(new DateTime(2024, 1, 30), new DateTime(2024, 2, 1), days.Add);
            Assert.Equal(3, days.Count);
            days.Clear();
            // With the start after the end, the action still runs once.
            DateExtensions.IterateDateInterval(new DateTime(2024, 2, 1), new DateTime(2024, 1, 1), days.Add);
            Assert.Single(days);
        }
    }

    public class CollectionHelpersTests
    {
        [Fact]
        public void AddRangeSkipsItemsAlreadyThereAndRepeats()
        {
            IList<string> list = new List<string> { "a" };
            // The existing a, the repeated b and the null are skipped, leaving a, b.
            list.AddRangeIfNotAlreadyIncluded(new[] { "a", "b", "b", null });
            Assert.Equal(new[] { "a", "b" }, list);
        }

        [Fact]
        public void InsertSortedPlacesAfterEqualItemsAndSortMovesInPlace()
        {
            var collection = new ObservableCollection<int> { 1, 3, 5 };
            // The new 3 joins the equal 3, and 9 goes after the last item.
            collection.InsertSorted(3, Comparer<int>.Default);
            collection.InsertSorted(9, Comparer<int>.Default);
            Assert.Equal(new[] { 1, 3, 3, 5, 9 }, collection);

            var names = new ObservableCollection<string> { "c", "a", "b" };
            // Sorting by the item itself reorders the collection in place, as the assert on names
            // shows.
            names.Sort(x => x);
            Assert.Equal(new[] { "a", "b", "c" }, names);
        }
    }

    public class CopyHelperTests
    {
        /// <summary>
        /// Size is long here but int on Target, so the types differ and it is not copied.
        /// </summary>
        private class Source { public string Name { get; set; } public int Age { get; set; } public long Size { get; set; } }
        private class Target { public string Name { get; set; } public int Age { get; set; } public int Size { get; set; } }
        /// <summary>
        /// Its property names are left out of the copy; here that is Age.
        /// </summary>
        private class Excluded { public int Age { get; set; } }

        [Fact]
        public void CopiesSameNamedSameTypedPropertiesExceptExcluded()
        {
            // Age and Size start at 1 and 2 so the asserts can show that both stay untouched.
            var target = new Target { Age = 1, Size = 2 };
            target.CopyFrom(new Source { Name = "x", Age = 40, Size = 99 }, typeof(Excluded));
            Assert.Equal("x", target.Name);
            Assert.Equal(1, target.Age);
            Assert.Equal(2, target.Size);
        }
    }

    public class RectangleHelpersTests
    {
        [Fact]
        public void SliceCutsColumnsLeftToRightAndClipsAtTheEdge()
        {
            // Three columns of 10 / 3 = 3 pixels and two rows of 5. Cells are indexed [column,
            // row], so [2, 1] starts at x 6, y 5, and the last pixel column, x 9, is left out.
            var cells = new Rectangle(0, 0, 10, 10).Slice(3, 2);
            Assert.Equal(new Rectangle(0, 0, 3, 5), cells[0, 0]);
            Assert.Equal(new Rectangle(6, 5, 3, 5), cells[2, 1]);
            // Zero columns and zero rows give an empty array.
            Assert.Empty(new Rectangle(0, 0, 10, 10).Slice(0, 0));
        }

        [Fact]
        public void SliceRightToLeftStartsAtTheRightEdge()
        {
            var cells = new Rectangle(0, 0, 10, 10).SliceRightToLeft(2, 1);
            // With two columns of width 5, the first cell sits at x 5 and the second at x 0.
            Assert.Equal(new Rectangle(5, 0, 5, 10), cells[0, 0]);
            Assert.Equal(new Rectangle(0, 0, 5, 10), cells[1, 0]);
        }
    }
}
