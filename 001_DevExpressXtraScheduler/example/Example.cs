// Loads resources and appointments from DataTables through the scheduler data layer's mappings,
// then lists one week's appointments, a pattern's occurrences included.
using System;
using System.Data;
using DevExpress.XtraScheduler;
using DevExpress.XtraScheduler.Data;

static class Example
{
    static void Main()
    {
        var resourceTable = new DataTable();
        resourceTable.Columns.Add("ResourceID", typeof(int));
        resourceTable.Columns.Add("Name", typeof(string));
        resourceTable.Columns.Add("OleColor", typeof(int));
        resourceTable.Columns.Add("Room", typeof(string));
        resourceTable.Rows.Add(1, "Anna", 255, "A-12");
        resourceTable.Rows.Add(2, "Ben", DBNull.Value, "B-3");

        var resources = new ResourceDataManager();
        resources.MappingInfo.Id = "ResourceID";
        resources.MappingInfo.Caption = "Name";
        resources.MappingInfo.Color = "OleColor";
        resources.CustomFieldMappings.Add(new ResourceCustomFieldMapping("Room", "Room"));
        resources.DataSource = resourceTable;
        foreach (Resource resource in resources.Items)
            Console.WriteLine("Resource {0}: {1}, {2}, room {3}", resource.Id, resource.Caption, resource.Color, resource.CustomFields["Room"]);

        var storage = new SchedulerStorage();
        var table = new DataTable();
        table.Columns.Add("AllDay", typeof(bool));
        table.Columns.Add("Status", typeof(int));
        table.Rows.Add(true, 2);
        storage.Appointments.DataSource = table;
        Console.WriteLine("From the table: all day {0}, status {1}", storage.Appointments[0].AllDay, storage.Appointments.Statuses[storage.Appointments[0].StatusId].DisplayName);

        var monday = new DateTime(2026, 12, 14);
        var standUp = new Appointment(AppointmentType.Pattern, monday.AddHours(9), monday.AddHours(9.25)) { RecurrenceInfo = new RecurrenceInfo { Periodicity = 1, OccurrenceCount = 5 } };
        storage.Appointments.Add(standUp);
        storage.Appointments.CreateException(standUp, AppointmentType.DeletedOccurrence, 2);
        storage.Appointments.Add(new Appointment(AppointmentType.Normal, monday.AddDays(1).AddHours(9), monday.AddDays(1).AddHours(10)));
        storage.FilterAppointment += (sender, e) => e.Cancel = ((Appointment)e.Object).Start.DayOfWeek == DayOfWeek.Friday;

        Console.WriteLine("The week of {0:d}, Fridays left out:", monday);
        foreach (Appointment apt in storage.GetAppointments(monday, monday.AddDays(7)))
            Console.WriteLine("  {0:ddd HH:mm}-{1:HH:mm} {2}", apt.Start, apt.End, apt.Type);
    }
}
