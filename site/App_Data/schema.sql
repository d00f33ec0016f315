-- The tables and columns that the pages read and write; text columns default to '' (the pages Trim every value).
CREATE TABLE personalization_master (
  background TEXT NOT NULL DEFAULT '',
  font_color TEXT NOT NULL DEFAULT '',
  line_color TEXT NOT NULL DEFAULT '',
  header_footer_color TEXT NOT NULL DEFAULT '',
  header_footer_font_color TEXT NOT NULL DEFAULT '');
INSERT INTO personalization_master VALUES ('#FFFFFF', '#000033', '#336699', '#336699', '#FFFFFF');

-- userpassword: the upper-case hex MD5 of the password.
CREATE TABLE svc_users_and_roles (
  username TEXT NOT NULL DEFAULT '',
  userpassword TEXT NOT NULL DEFAULT '');

CREATE TABLE svc_access_logs (
  log_no INTEGER PRIMARY KEY AUTOINCREMENT,
  hostname TEXT NOT NULL DEFAULT '',
  ip TEXT NOT NULL DEFAULT '',
  login_date_time TEXT NOT NULL DEFAULT '',
  login_username TEXT NOT NULL DEFAULT '',
  login_successful_flag TEXT NOT NULL DEFAULT '');

CREATE TABLE svc_system_documentation (
  documentation_no INTEGER PRIMARY KEY AUTOINCREMENT,
  application_no TEXT NOT NULL DEFAULT '',
  application_name TEXT NOT NULL DEFAULT '',
  application_class TEXT NOT NULL DEFAULT '',
  max_users INTEGER NOT NULL DEFAULT 0,
  sla_coretime TEXT NOT NULL DEFAULT '',
  sla_responsetime TEXT NOT NULL DEFAULT '',
  sla_rto TEXT NOT NULL DEFAULT '',
  production_start_date TEXT NOT NULL DEFAULT '',
  bp_contact_name TEXT NOT NULL DEFAULT '',
  bp_contact_email TEXT NOT NULL DEFAULT '',
  it_support_name TEXT NOT NULL DEFAULT '',
  it_support_email TEXT NOT NULL DEFAULT '',
  sla_review_frequency TEXT NOT NULL DEFAULT '',
  sla_last_reviewed_date TEXT NOT NULL DEFAULT '',
  pri_lang_text TEXT NOT NULL DEFAULT '',
  sec_lang_text TEXT NOT NULL DEFAULT '',
  pri_url TEXT NOT NULL DEFAULT '',
  sec_url TEXT NOT NULL DEFAULT '');
