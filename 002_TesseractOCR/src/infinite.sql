-- The local database that DBClassLocal opens: the tables and columns that Form1's SQL names.
CREATE DATABASE IF NOT EXISTS infinite;
USE infinite;
CREATE TABLE IF NOT EXISTS tbl_settings (id INT AUTO_INCREMENT PRIMARY KEY, secs_code INT NOT NULL);
INSERT INTO tbl_settings (id, secs_code) SELECT 1, 999 FROM DUAL WHERE NOT EXISTS (SELECT * FROM tbl_settings);
CREATE TABLE IF NOT EXISTS tbl_alarm (id INT AUTO_INCREMENT PRIMARY KEY, alarm_code VARCHAR(255), alarm VARCHAR(255),
  file VARCHAR(1024), data TEXT, date DATE, time TIME);
CREATE TABLE IF NOT EXISTS tbl_alarm_list (id INT AUTO_INCREMENT PRIMARY KEY, alarm_code VARCHAR(255),
  alarm_code_to_queue VARCHAR(255), alarm_string VARCHAR(255));
CREATE TABLE IF NOT EXISTS tbl_alarm_list_ref (id INT AUTO_INCREMENT PRIMARY KEY, alarm_string VARCHAR(255),
  alarm_code_to_queue VARCHAR(255));
CREATE TABLE IF NOT EXISTS tbl_capturing_library (id INT AUTO_INCREMENT PRIMARY KEY, captured_string VARCHAR(255),
  link_to_alarm_id INT);
CREATE TABLE IF NOT EXISTS tbl_enhancer_recipe (id INT AUTO_INCREMENT PRIMARY KEY, min INT NOT NULL, max INT NOT NULL,
  tried TINYINT NOT NULL DEFAULT 0);
