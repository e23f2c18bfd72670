-- Test data, loaded by test.sh over the schema. Sales dates count back from today; the tests
-- report on today-20 to today-10.
DELETE FROM OrderTransaction; DELETE FROM OrderDetail; DELETE FROM OrderDiscountDetail;
DELETE FROM ProductGroup; DELETE FROM ProductDept; DELETE FROM Products;
DELETE FROM QuestionDefineData; DELETE FROM QuestionDefineOption; DELETE FROM QuestionDefineDetail;
DELETE FROM Programpropertyvalue; DELETE FROM Staffs; DELETE FROM StaffRoleAccessInventory;
DELETE FROM ProductLevel;

INSERT INTO ProductLevel VALUES (1, 'HQ', 'Head office', 1), (2, 'WH', 'Warehouse', 2),
  (5, 'S05', 'สาขาห้า', 4), (7, 'S07', 'Branch Seven', 3);
-- Staff 3 reaches levels 1, 2, 5 and 7; staff 4's role reaches none.
INSERT INTO Staffs VALUES (3, 1), (4, 2);
INSERT INTO StaffRoleAccessInventory VALUES (1, 1), (1, 2), (1, 5), (1, 7);
-- Shop 5 leaves drinks out of its reports.
INSERT INTO Programpropertyvalue VALUES (2, 10, 5, 1, '''DRINK''');

INSERT INTO ProductGroup VALUES (1, 'FOOD'), (2, 'DRINK');
INSERT INTO ProductDept VALUES (1, 1), (2, 2);
INSERT INTO Products VALUES (1, 1), (2, 2);

-- Form fields: QDD0 is question 10, QDD1 20, QDD2 30, QDD4 60, QDD5 70, QDD6 80. Question 40 is
-- deleted and 50 has no options.
INSERT INTO QuestionDefineData VALUES (10, 'เพศ', 'เพศ', 0), (20, 'Age', 'Age', 0),
  (30, 'Visit', 'Visit', 0), (40, 'Old question', '', 1), (50, 'No options', '', 0),
  (60, 'Q60', '', 0), (70, 'Q70', '', 0), (80, 'Q80', '', 0);
INSERT INTO QuestionDefineOption VALUES (101, 10, 'ไม่ระบุ'), (102, 10, 'ชาย'), (103, 10, 'หญิง'),
  (201, 20, 'Young'), (202, 20, 'Old'), (301, 30, 'First'), (401, 40, 'Gone'),
  (601, 60, 'A60'), (701, 70, 'A70'), (801, 80, 'A80');

-- Bills 1 to 3 count for shop 5; bills 4 to 7 and the drink and set lines of bill 1 do not.
INSERT INTO OrderTransaction VALUES
  (1, 1, 5, CURDATE() - INTERVAL 15 DAY, 11, 2),
  (2, 1, 5, CURDATE() - INTERVAL 10 DAY, 12, 2),
  (3, 1, 5, CURDATE() - INTERVAL 20 DAY, 13, 2),
  (4, 1, 5, CURDATE() - INTERVAL 9 DAY, 14, 2),
  (5, 1, 7, CURDATE() - INTERVAL 15 DAY, 15, 2),
  (6, 1, 5, CURDATE() - INTERVAL 15 DAY, 0, 2),
  (7, 1, 5, CURDATE() - INTERVAL 15 DAY, 17, 1);
INSERT INTO OrderDetail VALUES (1, 1, 1, 1, 2, 0), (2, 1, 1, 2, 5, 0), (3, 1, 1, 1, 19, -1),
  (4, 1, 1, 1, 23, -3), (1, 2, 1, 1, 1, 0), (1, 3, 1, 1, 3, 0), (1, 4, 1, 1, 7, 0),
  (1, 5, 1, 1, 11, 0), (1, 6, 1, 1, 13, 0), (1, 7, 1, 1, 17, 0);
INSERT INTO OrderDiscountDetail VALUES (1, 1, 1, 100), (2, 1, 1, 1000), (3, 1, 1, 1900),
  (4, 1, 1, 2300), (1, 2, 1, 50), (1, 3, 1, 90), (1, 4, 1, 700), (1, 5, 1, 1100),
  (1, 6, 1, 1300), (1, 7, 1, 1700);
INSERT INTO QuestionDefineDetail VALUES (1, 1, 10, 102), (1, 1, 20, 201), (1, 1, 30, 301),
  (2, 1, 10, 102), (2, 1, 20, 202), (3, 1, 10, 103), (3, 1, 20, 201), (3, 1, 30, 301),
  (4, 1, 10, 102), (4, 1, 20, 201), (5, 1, 10, 102), (5, 1, 20, 201),
  (6, 1, 10, 102), (6, 1, 20, 201), (7, 1, 10, 102), (7, 1, 20, 201);
