-- The tables and columns that the pages read and write; text columns default to ''. The documentation's
-- text columns may also be NULL, as an Access field that is not required.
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
  application_no TEXT DEFAULT '',
  application_name TEXT DEFAULT '',
  application_class TEXT DEFAULT '',
  max_users INTEGER NOT NULL DEFAULT 0,
  sla_coretime TEXT DEFAULT '',
  sla_responsetime TEXT DEFAULT '',
  sla_rto TEXT DEFAULT '',
  production_start_date TEXT DEFAULT '',
  bp_contact_name TEXT DEFAULT '',
  bp_contact_email TEXT DEFAULT '',
  it_support_name TEXT DEFAULT '',
  it_support_email TEXT DEFAULT '',
  sla_review_frequency TEXT DEFAULT '',
  sla_last_reviewed_date TEXT DEFAULT '',
  pri_lang_text TEXT DEFAULT '',
  sec_lang_text TEXT DEFAULT '',
  pri_url TEXT DEFAULT '',
  sec_url TEXT DEFAULT '');
