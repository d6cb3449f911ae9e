using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Bribelio.Instrumentation;
using DortaTra.Core;
using DortaTra.DataStructures.Locations;

namespace DortaTra.Database.Services
{

    public class LorledorRoom
    {
        public LorledorRoom(int roomId, string roomName)
        {
            RoomName = roomName;
            RoomId = roomId;
        }

        private LorledorRoom()
        {
        }

        public int RoomId { get; private set; }

        public string RoomName { get; private set; }

        public static LorledorRoom Create(IDataReader results)
        {
            return new LorledorRoom()
            {
                RoomId = results.GetInt32(0),
                RoomName = results.GetString(1)
            };
        }
    }

    /// <summary>
    /// Represents a service that interfaces with the underlying database device(s) (i.e. DatabaseConnection). 
    /// </summary>
    internal class RoomServices
    {
        private static string tableName = "room";

        // Looked up on each use: opening the main database again, as CreateArchive does, puts a
        // new connection object in place of the one passed to the constructor.
        private DatabaseConnection main { get { return Database.DatabaseServices.DB.Main; } }
        private readonly List<LorledorRoom> rooms = new List<LorledorRoom>();

        public RoomServices(DatabaseConnection main)
        {
            //Get all rows from room table
            var sql = "Select Id, name from " + tableName;
            var results = main.SqlSelect(sql);
            if(results != null)
            {
                while(results.Read())//One or more 
                {
                    rooms.Add(LorledorRoom.Create(results));
                }
                results.Dispose();
            }
        }

        /// <summary>
        /// Returns a list of LorledorRooms
        /// </summary>
        public List<LorledorRoom> Rooms
        {
            get
            {
                return rooms;
            }
        }
        /// <summary>
        /// Creates a room in database
        /// </summary>
        /// <param Name="roomName"></param>
        /// <returns>LorledorRoom</returns>
        public LorledorRoom CreateRoom(string roomName)
        {
            //If room name exists, return room
            var existingRoom = rooms.FirstOrDefault(r => r.RoomName == roomName);
            if(existingRoom != null)
            {
                return existingRoom;
            }

            //Else, add room name to existing room collection
            var sql = "insert into " + tableName +  " Values (null, " + main.Convert.StringToSql(roomName) + ")";
            if (main.SqlExecute(sql) == 0)
            {
                return null;
            }

            sql = "select last_insert_rowid();";
            var results = main.SqlSelect(sql);
            if(results != null)
            {
                results.Read();
                existingRoom = new LorledorRoom(results.GetInt32(0), roomName);
            }
            rooms.Add(existingRoom);
            return existingRoom;
        }

        private void DropRooms()
        {
            var sql = "delete from " + tableName + "; delete from sqlite_sequence where name = '" + tableName + "';";
            main.SqlExecute(sql);
        }

       

    }
}
