-- The tables behind DLL_SQL.clsSQL's queries: each staff member's formula groups, their formulas
-- and the formulas' items, for prescriptions (cmp_) and for acupuncture (acup_).
CREATE TABLE cmp_formula_grp (grp_id serial PRIMARY KEY, staff_no varchar(20) NOT NULL, grp_name varchar(100) NOT NULL);
CREATE TABLE cmp_formula (cmp_id serial PRIMARY KEY, grp_id int NOT NULL REFERENCES cmp_formula_grp,
    cmp_name varchar(100) NOT NULL, cmp_pinyin varchar(100), cmp_stk_no int);
CREATE TABLE cmp_formula_dtl (cmp_id int NOT NULL REFERENCES cmp_formula, herb_name varchar(100) NOT NULL, dose numeric(8, 2));

CREATE TABLE acup_formula_grp (grp_id serial PRIMARY KEY, staff_no varchar(20) NOT NULL, grp_name varchar(100) NOT NULL);
CREATE TABLE acup_formula (acup_id serial PRIMARY KEY, grp_id int NOT NULL REFERENCES acup_formula_grp,
    acup_name varchar(100) NOT NULL, acup_pinyin varchar(100), acup_stk_no int);
CREATE TABLE acup_formula_dtl (acup_id int NOT NULL REFERENCES acup_formula, acupoint varchar(100) NOT NULL);
