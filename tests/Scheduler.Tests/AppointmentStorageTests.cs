/*
 * Exercises SchedulerStorage in memory, with one storage per test instance. It covers adding and
 * removing appointments, reading them from a DataTable through column mappings, and filtering a
 * period through FilterAppointment. It also covers expanding a recurring pattern with changed and
 * deleted exceptions and conflicts, and the default label and status sets. Every time is an offset
 * from one fixed day.
 */
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using DevExpress.XtraScheduler;
using Xunit;

namespace Scheduler.Tests
{
    public class AppointmentStorageTests
    {
        private readonly SchedulerStorage storage = new SchedulerStorage();
        private readonly DateTime monday = new DateTime(2026, 12, 14);

        private Appointment Pattern()
        {
            // Periodicity 2 and OccurrenceCount 3 give occurrences 0, 1 and 2 on days 0, 2 and 4
            // from 9 to 10, all inside the seven-day window the tests query.
            var pattern = new Appointment(AppointmentType.Pattern, monday.AddHours(9), monday.AddHours(10)) { RecurrenceInfo = new RecurrenceInfo { Periodicity = 2, OccurrenceCount = 3 } };
            storage.Appointments.Add(pattern);
            return pattern;
        }

        private DateTime[] Starts(AppointmentBaseCollection appointments)
        {
            return appointments.Cast<Appointment>().Select(a => a.Start).ToArray();
        }

        [Fact]
        public void AddRemoveAndContains()
        {
            var first = new Appointment(AppointmentType.Normal, monday, monday.AddHours(1));
            var second = new Appointment(AppointmentType.Normal, monday, monday.AddHours(2));
            // An appointment counts as new until the collection holds it.
            Assert.True(storage.Appointments.IsNewAppointment(first));
            storage.Appointments.AddRange(new[] { first, second });
            Assert.True(storage.Appointments.Contains(second));
            Assert.False(storage.Appointments.IsNewAppointment(first));
            storage.Appointments.Remove(first);
            Assert.Same(second, storage.Appointments[0]);
            Assert.Equal(1, storage.Appointments.Items.Count);
        }

        [Fact]
        public void RowsGiveAllDayAndStatusAndTheMappedColumnsGiveTheSupport()
        {
            var table = new DataTable();
            table.Columns.Add("Whole", typeof(bool));
            table.Columns.Add("State", typeof(int));
            table.Columns.Add("Kind", typeof(int));
            table.Columns.Add("Repeat", typeof(string));
            table.Rows.Add(true, 3, 0, "");
            // The DBNull in the mapped AllDay column is expected to read as false.
            table.Rows.Add(DBNull.Value, DBNull.Value, 0, "");
            storage.Appointments.Mappings.AllDay = "Whole";
            storage.Appointments.Mappings.Status = "State";
            storage.Appointments.DataSource = table;

            Assert.True(storage.Appointments[0].AllDay);
            Assert.Equal(3, storage.Appointments[0].StatusId);
            Assert.False(storage.Appointments[1].AllDay);
            // With only AllDay and Status mapped, neither recurrence nor reminders are supported;
            // recurrence is expected to need both the Type and the RecurrenceInfo columns, as the
            // next steps show.
            Assert.False(storage.Appointments.SupportsRecurrence);
            Assert.False(storage.Appointments.SupportsReminders);

            storage.Appointments.Mappings.Type = "Kind";
            Assert.False(storage.Appointments.SupportsRecurrence);
            storage.Appointments.Mappings.RecurrenceInfo = "Repeat";
            Assert.True(storage.Appointments.SupportsRecurrence);
            Assert.Equal(DateSavingType.LocalTime, storage.Appointments.DateSaving);
            // DateSaving set on the appointment collection is expected to reach its DataManager.
            storage.Appointments.DateSaving = DateSavingType.Utc;
            Assert.Equal(DateSavingType.Utc, storage.Appointments.DataManager.DateSaving);
        }

        [Fact]
        public void APeriodIsFilteredWithoutChangingItems()
        {
            storage.Appointments.Add(new Appointment(AppointmentType.Normal, monday.AddHours(8), monday.AddHours(9)));
            storage.Appointments.Add(new Appointment(AppointmentType.Normal, monday.AddDays(1), monday.AddDays(1).AddHours(1)));
            storage.Appointments.Add(new Appointment(AppointmentType.Normal, monday.AddDays(9), monday.AddDays(9).AddHours(1)));
            // Cancelling in FilterAppointment hides the appointment at 8 o'clock, and the one nine
            // days on lies outside the week, so only the next day's start remains while Items
            // still holds all three.
            storage.FilterAppointment += (sender, e) => e.Cancel = ((Appointment)e.Object).Start.Hour == 8;

            Assert.Equal(new[] { monday.AddDays(1) }, Starts(storage.GetAppointments(monday, monday.AddDays(7))));
            Assert.Equal(3, storage.Appointments.Items.Count);
        }

        [Fact]
        public void APatternsOccurrencesExceptionsAndConflicts()
        {
            Appointment pattern = Pattern();
            Assert.Equal(new[] { 9, 9, 9 }, storage.Appointments.Items.GetAppointments(monday, monday.AddDays(7)).Cast<Appointment>().Select(a => a.Start.Hour));
            Appointment third = storage.Appointments.GetOccurrence(pattern, 2);
            var thirdSlot = new TimeInterval(third.Start, third.End);
            Assert.Equal(monday.AddDays(4).AddHours(9), third.Start);
            // An occurrence's own slot is not a conflict for it or for its pattern, and index 3 is
            // null because the count is 3.
            Assert.Empty(storage.Appointments.GetConflicts(third, thirdSlot));
            Assert.Empty(storage.Appointments.GetConflicts(pattern, new TimeInterval(pattern.Start, pattern.End)));
            Assert.Null(storage.Appointments.GetOccurrence(pattern, 3));

            // Exception 0 moves to 12 to 13 and exception 1 deletes day 2. The week then lists
            // starts at 12:00 on day 0 and 9:00 on day 4, and the pattern has two exceptions.
            Appointment changed = storage.Appointments.CreateException(pattern, AppointmentType.ChangedOccurrence, 0);
            changed.Start = changed.Start.AddHours(3);
            changed.End = changed.End.AddHours(3);
            Appointment deleted = storage.Appointments.CreateException(pattern, AppointmentType.DeletedOccurrence, 1);
            Assert.Equal(new[] { monday.AddHours(12), monday.AddDays(4).AddHours(9) }, Starts(storage.Appointments.Items.GetAppointments(monday, monday.AddDays(7))));
            Assert.Equal(2, storage.Appointments.GetExceptions(pattern).Count);

            // Restoring the deleted occurrence brings the week back to three appointments.
            storage.Appointments.RestoreOccurrence(deleted);
            Assert.Equal(3, storage.Appointments.Items.GetAppointments(monday, monday.AddDays(7)).Count);

            var meeting = new Appointment(AppointmentType.Normal, monday.AddHours(11), monday.AddHours(13));
            storage.Appointments.Add(meeting);
            // The 11 to 13 meeting overlaps only the moved occurrence at 12 to 13; an appointment
            // put on the third occurrence's slot is then that occurrence's only conflict.
            Assert.Equal(new[] { changed }, storage.Appointments.GetConflicts(meeting, new TimeInterval(monday.AddHours(11), monday.AddHours(13))).Cast<Appointment>());
            var late = new Appointment(AppointmentType.Normal, third.Start, third.End);
            storage.Appointments.Add(late);
            Assert.Equal(new[] { late }, storage.Appointments.GetConflicts(third, thirdSlot).Cast<Appointment>());

            // Removing the pattern is expected to remove its exceptions too, leaving the two
            // normal appointments in the order they were added.
            storage.Appointments.CreateException(pattern, AppointmentType.DeletedOccurrence, 1);
            storage.Appointments.Remove(pattern);
            Assert.Equal(new[] { meeting, late }, storage.Appointments.Items.Cast<Appointment>());
        }

        [Fact]
        public void LabelsAndStatusesKeepTheirDefaultsUntilEdited()
        {
            Assert.True(storage.Appointments.Labels.HasDefaultContent());
            // Changing one status colour is enough to leave the defaults, and LoadDefaults
            // restores them.
            storage.Appointments.Statuses[0].Color = Color.Black;
            Assert.False(storage.Appointments.Statuses.HasDefaultContent());
            storage.Appointments.Statuses.LoadDefaults();
            Assert.True(storage.Appointments.Statuses.HasDefaultContent());
        }
    }
}
