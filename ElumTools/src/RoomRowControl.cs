/*
 * One row in the element list: a DevExpress panel showing an element name and a red X button.
 * After a Yes confirmation, the row marks itself removed, disables the X, raises RoomRemoved with
 * its fixed index and adds an Undo button. Undo reverses the display, removes that button and
 * raises RoomRestored with the same index, so a subscriber can track which positions are removed.
 */
using DevExpress.Data.Filtering;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using System;
using System.Drawing;
using System.Windows.Forms;
using Color = System.Drawing.Color;
using Timer = System.Windows.Forms.Timer;

namespace ElumTools
{    
    public class RoomRowControl : PanelControl
    {
        public delegate void RoomRemovedEventHandler(int index);
        public delegate void RoomRestoredEventHandler(int index);

        public event RoomRemovedEventHandler? RoomRemoved;
        public event RoomRestoredEventHandler? RoomRestored;

        /// <summary>
        /// The row's position in the owner's list, fixed at construction and reported by both
        /// events.
        /// </summary>
        private readonly int _index;
        private readonly string _roomName;
        private LabelControl lblRoom;
        private SimpleButton btnRemove;
        private SimpleButton btnUndo;
        private Timer timerUndo;

        public RoomRowControl(int index, string roomName)
        {
            _index = index;
            _roomName = roomName;
            this.Height = 32;
            this.Width = 350;
            this.BorderStyle = BorderStyles.NoBorder;
            InitializeControls();
        }

        private void InitializeControls()
        {
            lblRoom = new LabelControl { Text = _roomName, Location = new Point(8, 8), Width = 250 };
            this.Controls.Add(lblRoom);

            btnRemove = new SimpleButton
            {
                Text = "X",
                ForeColor = Color.Red,
                Font = new Font(this.Font, FontStyle.Bold),
                Width = 28,
                Height = 28,
                Location = new Point(this.Width - 40, 2)
            };
            btnRemove.Click += RemoveClicked;
            this.Controls.Add(btnRemove);
        }

        private void RemoveClicked(object sender, EventArgs e)
        {
            // Answering No leaves the row unchanged and raises nothing.
            if (MessageBox.Show($"Remove '{_roomName}'?", "Confirm Remove", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
            {
                lblRoom.Text = $"(Removed) {_roomName}";
                // Keeping the X disabled while the row is removed means at most one Undo button
                // exists and RoomRemoved cannot fire twice without an undo between.
                btnRemove.Enabled = false;
                RoomRemoved?.Invoke(_index);

                btnUndo = new SimpleButton
                {
                    Text = "Undo",
                    Width = 50,
                    Height = 28,
                    Location = new Point(this.Width - 95, 2)
                };
                btnUndo.Click += UndoClicked;
                this.Controls.Add(btnUndo);
            }
        }

        private void UndoClicked(object sender, EventArgs e)
        {
            lblRoom.Text = _roomName;
            btnRemove.Enabled = true;
            // Dropped from the row; the next removal creates a new Undo button.
            this.Controls.Remove(btnUndo);
            RoomRestored?.Invoke(_index);
        }
    }
}
