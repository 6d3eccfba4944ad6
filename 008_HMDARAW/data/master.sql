-- Schema of the master database <AppName>RAW<yy>.sdf (institutions, reference lists, counts).
-- State, MSA and county codes are INT (read back as Int32): the search lists select them by Integer values.
CREATE TABLE hmda_panel_ts (
  year INTEGER, respid NVARCHAR(10), agycd NVARCHAR(1),
  panel_name NVARCHAR(30), panel_city NVARCHAR(25), panel_state NVARCHAR(2), panel_region INTEGER,
  panel_assets INTEGER, panel_other_lender INTEGER,
  ts_name NVARCHAR(30), ts_address NVARCHAR(40), ts_city NVARCHAR(25), ts_state NVARCHAR(2),
  ts_zip NVARCHAR(10), ts_tax_id NVARCHAR(10),
  parent_name NVARCHAR(30), parent_address NVARCHAR(40), parent_city NVARCHAR(25),
  parent_state NVARCHAR(2), parent_zip NVARCHAR(10),
  record_count INTEGER, validity_error NVARCHAR(1),
  topholder_rssdid NVARCHAR(10), topholder_name NVARCHAR(30), topholder_city NVARCHAR(25),
  topholder_state NVARCHAR(2), topholder_country NVARCHAR(40),
  respondent_rssdid NVARCHAR(10), parent_rssdid NVARCHAR(10), respondent_fips NVARCHAR(2),
  depostype INTEGER);
CREATE TABLE raw_data_state (
  state_code INT, state_name NVARCHAR(30), state_name_abv NVARCHAR(2),
  region_code INTEGER, record_count INTEGER, year INTEGER);
CREATE TABLE raw_data_msa_state (
  msa_code INT, msa_name NVARCHAR(60), state_code INT, record_count INTEGER, year INTEGER);
CREATE TABLE raw_data_msa_state_county (
  state_code INT, state_name NVARCHAR(30), state_name_abv NVARCHAR(2),
  msa_code INT, msa_name NVARCHAR(60), county_code INT, county_name NVARCHAR(40),
  record_count INTEGER);
CREATE TABLE raw_data_record_count (
  respid NVARCHAR(10), agycd NVARCHAR(1), state_code INT, msa_code INT,
  county_code INT, record_count INTEGER);
CREATE TABLE raw_data_inst_state (
  respid NVARCHAR(10), agycd NVARCHAR(1), state_code INT, record_count INTEGER);
CREATE TABLE raw_data_inst_msa_state (
  respid NVARCHAR(10), agycd NVARCHAR(1), state_code INT, msa_code INT,
  record_count INTEGER);
CREATE TABLE raw_data_msa_office (
  year INTEGER, agycd NVARCHAR(1), respid NVARCHAR(10), msa_code NVARCHAR(5), msa_name NVARCHAR(60));
