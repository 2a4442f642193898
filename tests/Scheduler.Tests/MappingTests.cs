/*
 * Checks how ResourceDataManager builds Resource items from a DataTable through its mappings. It
 * covers configured and default column names for id, caption and colour, and custom fields bound
 * by name to a column. It also covers the index and name lookup of MappingCollection. Each test
 * builds its own two-row table, so no state is shared.
 */
using System;
using System.Data;
using System.Drawing;
using System.Linq;
using DevExpress.XtraScheduler;
using DevExpress.XtraScheduler.Data;
using DevExpress.XtraScheduler.Native;
using Xunit;

namespace Scheduler.Tests
{
    public class MappingTests
    {
        private static DataTable ResourceTable(string id, string caption, string color)
        {
            var table = new DataTable();
            table.Columns.Add(id, typeof(int));
            table.Columns.Add(caption, typeof(string));
            table.Columns.Add(color, typeof(int));
            table.Columns.Add("Room", typeof(string));
            // Colour is stored as an OLE colour: 255 sets only the low byte, which is red, and the
            // DBNull in the second row is expected to give Color.Empty.
            table.Rows.Add(1, "Anna", 255, "A-12");
            table.Rows.Add(2, "Ben", DBNull.Value, "B-3");
            return table;
        }

        private static Resource[] Resources(ResourceDataManager manager)
        {
            return manager.Items.Cast<Resource>().ToArray();
        }

        [Fact]
        public void ResourcesComeFromTheConfiguredColumns()
        {
            var manager = new ResourceDataManager();
            manager.MappingInfo.Id = "ResourceID";
            manager.MappingInfo.Caption = "Name";
            manager.MappingInfo.Color = "OleColor";
            manager.DataSource = ResourceTable("ResourceID", "Name", "OleColor");

            Resource[] resources = Resources(manager);
            Assert.Equal(new object[] { 1, 2 }, resources.Select(r => r.Id));
            Assert.Equal("Anna", resources[0].Caption);
            Assert.Equal(Color.Red.ToArgb(), resources[0].Color.ToArgb());
            Assert.Equal(Color.Empty, resources[1].Color);
            // The mapping gives back the raw column value, not the converted Color.
            Assert.Equal(255, manager.Mappings["Color"].GetValue(resources[0]));
            Assert.Equal(DBNull.Value, manager.Mappings["Color"].GetValue(resources[1]));

            // Clearing the Id mapping is expected to leave no items.
            manager.MappingInfo.Id = "";
            Assert.Empty(manager.Items);
        }

        [Fact]
        public void WithNoNameConfiguredTheDefaultColumnsAreUsed()
        {
            DataTable table = ResourceTable("Id", "Caption", "Color");
            var manager = new ResourceDataManager { DataSource = table };
            Assert.Equal("Ben", Resources(manager)[1].Caption);
            // Setting DataSource to null empties Items, and assigning the table again reloads both
            // rows.
            manager.DataSource = null;
            Assert.Empty(manager.Items);
            manager.DataSource = table;
            Assert.Equal(2, manager.Items.Count);
        }

        [Fact]
        public void CustomFieldsFollowTheirMappings()
        {
            var manager = new ResourceDataManager { DataSource = ResourceTable("Id", "Caption", "Color") };
            var room = new ResourceCustomFieldMapping("Office", "Room");
            manager.CustomFieldMappings.Add(room);
            Assert.Equal("A-12", Resources(manager)[0].CustomFields["Office"]);

            // A change to a mapping's Member or Name after it is added takes effect on the next
            // read, and the name lookup follows the rename.
            room.Member = "Caption";
            Assert.Equal("Anna", Resources(manager)[0].CustomFields["Office"]);

            room.Name = "Desk";
            Assert.Same(room, manager.CustomFieldMappings["Desk"]);
            Assert.Null(manager.CustomFieldMappings["Office"]);

            manager.CustomFieldMappings.Remove(room);
            // Once removed, the mapping no longer feeds the resources, even when it points back at
            // Room.
            room.Member = "Room";
            Assert.Null(Resources(manager)[0].CustomFields["Desk"]);
        }

        [Fact]
        public void MappingCollectionKeepsItsNameLookupInStep()
        {
            var mappings = new MappingCollection();
            var caption = new ResourceCaptionMapping();
            Assert.Equal(0, mappings.Add(caption));
            // Adding the same mapping again returns its existing index rather than adding a second
            // entry, so Count is 2 after the Id mapping; an index out of range gives null.
            Assert.Equal(0, mappings.Add(caption));
            mappings.Add(new ResourceIdMapping());
            Assert.Equal(2, mappings.Count);
            Assert.Same(caption, mappings["Caption"]);
            Assert.Null(mappings[5]);

            mappings.Remove(caption);
            Assert.Null(mappings["Caption"]);
            mappings.Clear();
            Assert.Null(mappings["Id"]);
        }
    }
}
