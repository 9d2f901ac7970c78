-- Seed rows: a user who may work the five ALM screens (almuser / alm123), one who may not
-- (guest / guest123), the menus, captions, messages, list items and a few GL categories.
-- Safe to run again.

INSERT INTO SYS_tUser VALUES
 ('almuser', md5('alm123'), 'ALM User', 'ALMUSER', '001', 'Head Office', '15/12/2026', 'INR', 'EN', 'EN', 'Demo Company', 'Demo Bank', 'Asset Liability Management'),
 ('guest', md5('guest123'), 'Guest', 'GUEST', '001', 'Head Office', '15/12/2026', 'INR', 'EN', 'EN', 'Demo Company', 'Demo Bank', 'Asset Liability Management')
ON CONFLICT DO NOTHING;

INSERT INTO SYS_tMenu VALUES
 ('ALM',   NULL,  'Asset Liability Management', 'ALM',          'MAIN',  'ALM', 'M',  '/UI_MainMenu.aspx',            'M', 0),
 ('ALM01', 'ALM', 'Time Bucket Entity',         'ALM/TBEntity', 'ALMTB', 'TBA', 'A',  '/UL_TimeBucketEnt_Add.aspx',   'S', 1),
 ('ALM02', 'ALM', 'Time Bucket Entity View',    'ALM/TBView',   'ALMTB', 'TBV', 'V',  '/UL_TimeBucketEnt_View.aspx',  'S', 2),
 ('ALM03', 'ALM', 'Category Data Entry',        'ALM/IRBucket', 'ALMIR', 'IRA', 'A',  '/UL_IRTimeBucket_Add.aspx',    'S', 3),
 ('ALM04', 'ALM', 'Category Data Entry View',   'ALM/IRView',   'ALMIR', 'IRV', 'V',  '/UL_IRTimeBucket_View.aspx',   'S', 4),
 ('ALM05', 'ALM', 'GL Category Entity',         'ALM/GLCatg',   'FASCG', 'CGL', 'A',  '/UL_CatgryGLHeadLink_Add.aspx','S', 5)
ON CONFLICT DO NOTHING;

INSERT INTO SYS_tRoleMnu VALUES
 ('ALMUSER', 'ALM', 'ALL'), ('ALMUSER', 'ALM01', 'ALL'), ('ALMUSER', 'ALM02', 'ALL'),
 ('ALMUSER', 'ALM03', 'ALL'), ('ALMUSER', 'ALM04', 'ALL'), ('ALMUSER', 'ALM05', 'ALL')
ON CONFLICT DO NOTHING;

INSERT INTO SYS_tResource VALUES
 ('ALM01_PGCaption', 'EN', 'CAPTION', 'Time Bucket Entity'),
 ('ALM02_PGCaption', 'EN', 'CAPTION', 'Time Bucket Entity'),
 ('ALM03_PGCaption', 'EN', 'CAPTION', 'Category Data Entry'),
 ('ALM04_PGCaption', 'EN', 'CAPTION', 'Category Data Entry'),
 ('ALM05_PGCaption', 'EN', 'CAPTION', 'GL Category Entity'),
 ('P038',   'EN', 'MSG', ' Do you want to continue?'),
 ('P039',   'EN', 'MSG', 'Changes on the child page will be lost. Do you want to continue?'),
 ('ALM001', 'EN', 'MSG', 'Enter {0}.'),
 ('ALM002', 'EN', 'MSG', 'The record {0} already exists.'),
 ('ALM003', 'EN', 'MSG', 'The record {0} does not exist.'),
 ('ALM004', 'EN', 'MSG', 'The record {0} is {1}.'),
 ('ALM005', 'EN', 'MSG', 'The action {0} does not apply here.'),
 ('ALM010', 'EN', 'MSG', 'The record {0} is saved: {1}.'),
 ('ALM011', 'EN', 'MSG', 'The record {0} is deleted.'),
 ('SEC001', 'EN', 'MSG', 'You have no rights to the menu {0}.')
ON CONFLICT DO NOTHING;

INSERT INTO SYS_tListItem VALUES
 ('ALMBkt',   1, 'Interest Rate Sensitivity', 'IRS'),
 ('ALMBkt',   2, 'Structural Liquidity',      'SLQ'),
 ('PurpType', 1, 'Asset',                     'A'),
 ('PurpType', 2, 'Liability',                 'L')
ON CONFLICT DO NOTHING;

INSERT INTO FAS_tGLCatgMst VALUES
 ('CAT01', 'Cash and Balances', 'IRS', 'A', 'P01', 'RSA', 1, 'Approved', 'N', 'almuser', '15/12/2026'),
 ('CAT02', 'Term Deposits',     'IRS', 'L', 'P02', 'RSL', 2, 'Approved', 'N', 'almuser', '15/12/2026'),
 ('CAT03', 'Loans and Advances','SLQ', 'A', 'P03', 'RSA', 3, 'Approved', 'N', 'almuser', '15/12/2026')
ON CONFLICT DO NOTHING;

INSERT INTO FAS_tGLCatgHeadLnk VALUES ('CAT01', 'GL1001'), ('CAT02', 'GL2001'), ('CAT03', 'GL1101')
ON CONFLICT DO NOTHING;

INSERT INTO ALM_tTimeBktEnt VALUES
 ('TB01', 'IRS', 0, 0, 0, 1, 1, 0, 'VXAgdG8gb25lIG1vbnRo', 1, 'Approved', 'N', 'almuser', '15/12/2026'),
 ('TB02', 'IRS', 0, 0, 1, 3, 0, 0, 'T25lIHRvIHRocmVlIG1vbnRocw==', 2, 'Approved', 'N', 'almuser', '15/12/2026')
ON CONFLICT DO NOTHING;
