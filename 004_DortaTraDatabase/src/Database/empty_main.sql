-- Schema of a new, empty DortaTra main database (SQLite).
--
-- The build turns this file into empty_main.db3 (see the MakeEmptyMainDatabase target in
-- DortaTra.Database.csproj); the setup wizard and ConvertAccessToSQLite copy that file from the
-- program folder. Tables and columns are those the services read and write; the types follow the
-- Upgrade steps in DatabaseServices.cs. Identity columns are INTEGER PRIMARY KEY AUTOINCREMENT,
-- so that sqlite_sequence exists (RoomServices clears it).
--
-- The version row is 805, the highest step of DatabaseServices.Upgrade, so a database made from
-- this file is current: Upgrade runs no step on it.

-- Database version and type (1 = main, 2 = archive); the version is MAX(db_version).
CREATE TABLE dortatra (
    db_version SMALLINT NOT NULL,
    db_type BYTE
);

-- Application settings, one row per name.
CREATE TABLE property (
    name VARCHAR(64) NOT NULL,
    val VARCHAR(255),
    CONSTRAINT PrimaryKey PRIMARY KEY (name)
);

-- Users; authority: 0 User, 1 Admin, 2 God, 3 PowerUser. BIT columns hold -1 (true) or 0.
CREATE TABLE user_account (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    enabled BIT NOT NULL,
    authority BYTE NOT NULL,
    name_login VARCHAR(32) NOT NULL UNIQUE,
    name_full VARCHAR(64) NOT NULL,
    description VARCHAR(64),
    password_enabled BIT NOT NULL,
    password_login VARCHAR(32) NOT NULL,
    password_modify_date DATETIME NOT NULL,
    password_expires SMALLINT NOT NULL,
    password_change_on_login BIT NOT NULL,
    auto_logout_time SMALLINT NOT NULL,
    email_notification_enabled BOOLEAN DEFAULT 0,
    email_address VARCHAR(255) DEFAULT '',
    sms_notification_enabled BOOLEAN DEFAULT 0,
    phone_number VARCHAR(255) DEFAULT ''
);

-- Event log.
CREATE TABLE event_log (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    date_time DATETIME NOT NULL,
    type BYTE NOT NULL,
    user_name VARCHAR(64) NOT NULL,
    message VARCHAR(255)
);
CREATE INDEX date_time_eventlog ON event_log (date_time);
CREATE INDEX datetime_name_type ON event_log (date_time, type, user_name);

-- Locations 1..999 (ApexZ locations from 1000 up); room_number refers to room.id.
CREATE TABLE location (
    id INTEGER NOT NULL,
    name VARCHAR(64) NOT NULL,
    name_short VARCHAR(8),
    valid_for_portables BYTE,
    room_number INTEGER,
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);

CREATE TABLE room (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    name VARCHAR(64) NOT NULL
);

-- Instruments (sensors), keyed by the instrument's own id.
CREATE TABLE sensor (
    id INTEGER,
    model TEXT,
    name TEXT,
    last_download DATETIME,
    flow_rate REAL,
    flow_rate_units TEXT,
    view_volume REAL,
    firmware_version TEXT,
    cal_due_date VARCHAR(25),
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);

-- Data sets and their points.
CREATE TABLE data_set (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    sensor_id INTEGER NOT NULL,
    location_id INTEGER NOT NULL,
    channel SMALLINT NOT NULL,
    data_type TEXT NOT NULL,
    aggregate_type VARCHAR(16),
    units TEXT NOT NULL,
    is_virtual BIT NOT NULL
);
CREATE INDEX location_id ON data_set (location_id);
CREATE INDEX sensor_id ON data_set (sensor_id);
CREATE INDEX data_set__locationId_dataType ON data_set (location_id, data_type);

CREATE TABLE data_point (
    data_set_id INTEGER NOT NULL,
    val DOUBLE NOT NULL,
    date_time DATETIME NOT NULL,
    status BYTE NOT NULL
);
CREATE INDEX data_point__dataSetId_dateTime_val_status ON data_point (data_set_id, date_time, val, status);
CREATE INDEX data_point__dateTime_dataSetId ON data_point (date_time, data_set_id);

-- Collection type and instrument contact of each data set.
CREATE TABLE data_status (
    data_set_id INTEGER NOT NULL,
    data_collection_type VARCHAR(64) NOT NULL,
    port_sensor_id INTEGER NOT NULL,
    CONSTRAINT PrimaryKey PRIMARY KEY (data_set_id)
);

-- Ordered data-set lists of graphs and data tables.
CREATE TABLE data_set_list (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    list_id INTEGER NOT NULL,
    data_set_id INTEGER NOT NULL,
    data_order SMALLINT NOT NULL,
    param1 VARCHAR(32) NOT NULL,
    param2 VARCHAR(32) NOT NULL
);
CREATE INDEX list_id ON data_set_list (list_id);

-- Connections (type: a ConnectionType name) and instrument contacts (port_type: its number).
CREATE TABLE port_serial (
    id INTEGER NOT NULL,
    enable BYTE NOT NULL,
    com_port SMALLINT,
    baud_rate BYTE NOT NULL,
    data_bits BYTE NOT NULL,
    stop_bits BYTE NOT NULL,
    parity BYTE NOT NULL,
    type VARCHAR(64),
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);

CREATE TABLE port_ethernet (
    id INTEGER NOT NULL,
    enable BYTE NOT NULL,
    ip_address VARCHAR(64) NOT NULL,
    port INTEGER NOT NULL,
    type VARCHAR(64),
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);

CREATE TABLE port_sensor (
    id INTEGER NOT NULL,
    port_type BYTE NOT NULL,
    port_id INTEGER NOT NULL,
    enable BYTE NOT NULL,
    sensor_address SMALLINT,
    location_id INTEGER NOT NULL,
    driver_id INTEGER NOT NULL,
    bufferDL_enable BYTE,
    delete_buffer_enable BYTE,
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);
CREATE INDEX port_type_id ON port_sensor (port_type, port_id);

-- Drivers (type: a DriverTypeID number) and their name/value parameters.
CREATE TABLE driver (
    id INTEGER NOT NULL,
    type SMALLINT NOT NULL,
    is_shared BYTE,
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);

CREATE TABLE driver_param (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    driver_id INTEGER NOT NULL,
    name VARCHAR(64) NOT NULL,
    val VARCHAR(64) NOT NULL
);
CREATE INDEX driver_id ON driver_param (driver_id);

-- Graphs, data tables, cleanroom standard reports and maps (read and written by 022).
CREATE TABLE graph (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    owner_id INTEGER NOT NULL,
    is_public BYTE NOT NULL,
    name VARCHAR(32) NOT NULL,
    show_instrument BYTE NOT NULL,
    show_location BYTE NOT NULL,
    show_channel BYTE NOT NULL,
    duration_type BYTE NOT NULL,
    static_start_time DATETIME NOT NULL,
    static_end_time DATETIME NOT NULL,
    rolling_duration INTEGER NOT NULL,
    data_set_list_id INTEGER NOT NULL,
    left_axis_scale BYTE NOT NULL,
    right_axis_scale BYTE,
    right_data_set_list_id INTEGER
);
CREATE INDEX owner_id_graph ON graph (owner_id);
CREATE INDEX is_public_graph ON graph (is_public);

CREATE TABLE graph_line (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    graph_id INTEGER NOT NULL,
    enable BYTE NOT NULL,
    axis BYTE NOT NULL,
    type SMALLINT NOT NULL,
    line_value DOUBLE NOT NULL,
    param1 VARCHAR(32) NOT NULL,
    line_style BYTE,
    line_width BYTE
);
CREATE INDEX graph_id ON graph_line (graph_id);

CREATE TABLE data_table (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    owner_id INTEGER NOT NULL,
    is_public BYTE NOT NULL,
    name VARCHAR(32) NOT NULL,
    show_instrument BYTE NOT NULL,
    show_location BYTE NOT NULL,
    show_channel BYTE NOT NULL,
    duration_type BYTE NOT NULL,
    static_start_time DATETIME NOT NULL,
    static_end_time DATETIME NOT NULL,
    rolling_duration INTEGER NOT NULL,
    data_set_list_id INTEGER NOT NULL
);
CREATE INDEX owner_id ON data_table (owner_id);
CREATE INDEX is_public ON data_table (is_public);

CREATE TABLE particle_std_report (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    owner_id INTEGER NOT NULL,
    is_public BYTE NOT NULL,
    name VARCHAR(32) NOT NULL,
    static_start_time DATETIME NOT NULL,
    static_end_time DATETIME NOT NULL,
    standard_type VARCHAR(32) NOT NULL,
    class_level VARCHAR(32) NOT NULL,
    room_area DOUBLE NOT NULL,
    room_area_units VARCHAR(8) NOT NULL,
    room_air_flow BYTE NOT NULL,
    room_status BYTE NOT NULL,
    operator VARCHAR(64),
    test_date DATETIME
);

CREATE TABLE particle_std_report_location (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    std_report_id INTEGER NOT NULL,
    location_id INTEGER NOT NULL
);
CREATE INDEX std_report_id_location ON particle_std_report_location (std_report_id);

CREATE TABLE particle_std_report_particle_size (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    std_report_id INTEGER NOT NULL,
    particle_size VARCHAR(8) NOT NULL
);
CREATE INDEX std_report_id_particle_size ON particle_std_report_particle_size (std_report_id);

CREATE TABLE map (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    owner_id INTEGER NOT NULL,
    is_public BYTE NOT NULL,
    name VARCHAR(32) NOT NULL,
    map_type VARCHAR(32) NOT NULL,
    background_file VARCHAR(255)
);

CREATE TABLE map_item (
    id VARCHAR(64) NOT NULL,
    map_id INTEGER NOT NULL,
    item_type VARCHAR(32) NOT NULL,
    x DOUBLE NOT NULL,
    y DOUBLE NOT NULL,
    width DOUBLE NOT NULL,
    height DOUBLE NOT NULL,
    param1 VARCHAR(255),
    param2 VARCHAR(255),
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);
CREATE INDEX map_id ON map_item (map_id);

-- Alarm triggers (trigger_type NULL reads as DataLimits) and their sources
-- (source_type 'Location', 'DataType' or 'AggregateType').
CREATE TABLE alarm_trigger (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    name VARCHAR(32) NOT NULL,
    trigger_type VARCHAR(32),
    enabled BYTE NOT NULL,
    units VARCHAR(8) NOT NULL,
    alarm_high_enabled BYTE NOT NULL,
    alarm_low_enabled BYTE NOT NULL,
    warning_high_enabled BYTE NOT NULL,
    warning_low_enabled BYTE NOT NULL,
    alarm_high_value DOUBLE NOT NULL,
    alarm_low_value DOUBLE NOT NULL,
    warning_high_value DOUBLE NOT NULL,
    warning_low_value DOUBLE NOT NULL,
    alarm_delay_X_count INTEGER NOT NULL DEFAULT 0,
    alarm_delay_Y_totalcount INTEGER NOT NULL DEFAULT 0,
    alarm_delay_include_alarms BYTE NOT NULL DEFAULT 0,
    alarm_delay_include_warnings BYTE NOT NULL DEFAULT 0,
    alarm_delay_include_faults BYTE NOT NULL DEFAULT 0
);

CREATE TABLE alarm_trigger_data_source (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    alarm_trigger_id INTEGER NOT NULL,
    source_type VARCHAR(32) NOT NULL,
    param1 VARCHAR(32) NOT NULL,
    param2 VARCHAR(32) NOT NULL
);

-- Alarm log: statuses are AlarmStatusID numbers (Unknown is -10).
CREATE TABLE alarm_log (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    date_time DATETIME NOT NULL,
    alarm_status INTEGER NOT NULL,
    alarm_status_last INTEGER NOT NULL,
    data_set_id INTEGER NOT NULL,
    message VARCHAR(255)
);
CREATE INDEX date_time ON alarm_log (date_time);
CREATE INDEX alarm_log__id_dateTime_dataSetId ON alarm_log (id, date_time, data_set_id);
CREATE INDEX alarm_log__dataSetId_dateTime_alarmStatus_alarmStatusLast_message ON alarm_log (data_set_id, date_time, alarm_status, alarm_status_last, message);

CREATE TABLE alarm_log_ack (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    alarm_log_id INTEGER NOT NULL,
    data_set_id INTEGER NOT NULL,
    alarm_date_time DATETIME NOT NULL,
    entered_on DATETIME NOT NULL,
    entered_by VARCHAR(64) NOT NULL,
    message VARCHAR(255)
);
CREATE INDEX alarm_date_time ON alarm_log_ack (alarm_date_time);
CREATE INDEX alarm_log_ack__alarmLogId_enteredOn ON alarm_log_ack (alarm_log_id, entered_on);

-- Predefined acknowledgement messages, keyed by a GUID.
CREATE TABLE alarm_log_ack_predefined (
    id VARCHAR(64) NOT NULL,
    message VARCHAR(255) NOT NULL,
    CONSTRAINT PrimaryKey PRIMARY KEY (id)
);

CREATE TABLE alarm_log_unacked (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    alarm_log_id INTEGER NOT NULL
);


-- Rows of a new database.

INSERT INTO dortatra (db_version, db_type) VALUES (805, 1);

-- Settings the Upgrade steps seed (PropertyServices.Init adds the rest when missing).
INSERT INTO property (name, val) VALUES ('login_enable', '0');
INSERT INTO property (name, val) VALUES ('login_enter_name', '0');
INSERT INTO property (name, val) VALUES ('signature_show_name', '1');
INSERT INTO property (name, val) VALUES ('signature_show_line', '1');
INSERT INTO property (name, val) VALUES ('units_concentration', '19');
INSERT INTO property (name, val) VALUES ('units_sample_volume', '13');
INSERT INTO property (name, val) VALUES ('units_sample_time', '3');
INSERT INTO property (name, val) VALUES ('units_temperature', '6');
INSERT INTO property (name, val) VALUES ('units_air_velocity', '21');
INSERT INTO property (name, val) VALUES ('units_diff_pressure', '23');
INSERT INTO property (name, val) VALUES ('hints_enable', '1');
INSERT INTO property (name, val) VALUES ('login_on_startup', '0');
INSERT INTO property (name, val) VALUES ('download_port', '1');
INSERT INTO property (name, val) VALUES ('download_address', '0');
INSERT INTO property (name, val) VALUES ('login_authenticate', '1');
INSERT INTO property (name, val) VALUES ('db_auto_expire_enable', '0');
INSERT INTO property (name, val) VALUES ('db_auto_expire_older_than', '62');
INSERT INTO property (name, val) VALUES ('alarm_ack_alerts_enable', '1');
INSERT INTO property (name, val) VALUES ('login_minimum_password_length', '6');

-- The default users: the administrator (password not set yet, to be changed at the first login)
-- and a user without a password.
INSERT INTO user_account (enabled, authority, name_login, name_full, description, password_enabled,
    password_login, password_modify_date, password_expires, password_change_on_login, auto_logout_time,
    email_notification_enabled, email_address, sms_notification_enabled, phone_number)
VALUES (-1, 2, 'admin', 'Administrator', 'The DortaTra administrator.', -1,
    ' ', '2000-01-01 00:00:00', 0, -1, 10, 0, '', 0, '');
INSERT INTO user_account (enabled, authority, name_login, name_full, description, password_enabled,
    password_login, password_modify_date, password_expires, password_change_on_login, auto_logout_time,
    email_notification_enabled, email_address, sms_notification_enabled, phone_number)
VALUES (-1, 0, 'user', 'User', 'The DortaTra user.', 0,
    ' ', '2000-01-01 00:00:00', 0, 0, 10, 0, '', 0, '');

-- Locations 1 to 999, named as ResetLocationTableRows names them ("Location 007", "LOC007").
WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 999)
INSERT INTO location (id, name, name_short, valid_for_portables, room_number)
SELECT i, 'Location ' || substr('000' || i, -3, 3), 'LOC' || substr('000' || i, -3, 3), 0, NULL FROM n;
