-- Schema of the LAR table: one lar_data_<state_code> per state in the disk database of the
-- state's region (<AppName>RAW<yy>_<region>.sdf), and lar_data in temp_snapshot.sdf.
-- The column order is the order the program reads by ordinal.
CREATE TABLE lar_data (
  sequence INTEGER, respid NVARCHAR(10), agycd NVARCHAR(1), msa_code INTEGER,
  state_code INTEGER, county_code INTEGER, tract_code NVARCHAR(7), year INTEGER,
  loan_type NVARCHAR(1), property_type NVARCHAR(1), loan_purpose NVARCHAR(1),
  occupancy NVARCHAR(1), loan_amount NVARCHAR(5), preapprovals NVARCHAR(1),
  action_type NVARCHAR(1), applicant_ethnicity NVARCHAR(1), co_applicant_ethnicity NVARCHAR(1),
  applicant_race_1 NVARCHAR(1), applicant_race_2 NVARCHAR(1), applicant_race_3 NVARCHAR(1),
  applicant_race_4 NVARCHAR(1), applicant_race_5 NVARCHAR(1),
  co_applicant_race_1 NVARCHAR(1), co_applicant_race_2 NVARCHAR(1), co_applicant_race_3 NVARCHAR(1),
  co_applicant_race_4 NVARCHAR(1), co_applicant_race_5 NVARCHAR(1),
  applicant_sex NVARCHAR(1), co_applicant_sex NVARCHAR(1), applicant_income NVARCHAR(4),
  purchaser_type NVARCHAR(1), denial_reason_1 NVARCHAR(1), denial_reason_2 NVARCHAR(1),
  denial_reason_3 NVARCHAR(1), rate_spread NVARCHAR(5), HOEPA_status NVARCHAR(1),
  lien_status NVARCHAR(1), edit_status NVARCHAR(1), population INTEGER,
  minority_population_percent NUMERIC(5,2), median_income INTEGER,
  tract_msa_income_percent NUMERIC(5,2), owner_occ_units INTEGER,
  owner_occ_1_to_4_family INTEGER, app_date_pre_2004 NVARCHAR(1));
