-- The tests' data. Dates fall in this year, which the page's year lists always hold; the tests search February.
SET @y = YEAR(CURDATE());

INSERT INTO ProductLevel VALUES (1, 'คลังกลาง'), (2, 'ครัว'), (3, 'บาร์ <ชั้น 2>');
INSERT INTO StaffRoleInventory VALUES (1, 1, 1), (1, 2, 0), (1, 3, 0), (2, 2, 1), (2, 3, 0);
INSERT INTO Staffs VALUES (2, 'สมชาย', 'ใจดี');

INSERT INTO MaterialGroup VALUES (1, 'อาหาร', 0), (2, 'เครื่องดื่ม', 0), (3, 'เลิกใช้', 1);
INSERT INTO MaterialDept VALUES (1, 1, 'เนื้อสัตว์', 0), (2, 1, 'ผัก', 0), (3, 2, 'กาแฟ', 0);
INSERT INTO Materials VALUES
  (1, 'M001', 'หมู', 'kg', 1), (2, 'M002', 'ไก่', 'kg', 1), (3, 'V001', 'ผักกาด <ห่อ>', 'kg', 2), (4, 'D001', 'กาแฟคั่ว', 'bag', 3);
INSERT INTO report_material_grouping VALUES (1, 11, 'ของสด', 1, 1), (1, 11, 'ของสด', 1, 2), (2, 21, 'ขนมและเครื่องดื่ม', 1, 3);

-- inventories 1 and 2 are searched, 3 stays out; M001: opening 100 + 20 - 30 = 90, closing 90 + 50 - 10 - 25 - 5 = 100
INSERT INTO Document VALUES
  (1, 1, 1, CONCAT(@y, '-01-10')), (2, 2, 2, CONCAT(@y, '-01-20')), (3, 1, 4, CONCAT(@y, '-01-25')),
  (4, 1, 1, CONCAT(@y, '-02-01')), (5, 2, 3, CONCAT(@y, '-02-10')), (6, 1, 4, CONCAT(@y, '-02-28')),
  (7, 1, 5, CONCAT(@y, '-02-15')), (8, 1, 1, CONCAT(@y, '-03-05')), (9, 3, 1, CONCAT(@y, '-01-10')),
  (10, 3, 1, CONCAT(@y, '-02-10')), (11, 2, 2, CONCAT(@y, '-02-05'));
INSERT INTO DocDetail (DocumentID, MaterialID, Amount) VALUES
  (1, 1, 100), (2, 1, 20), (3, 1, 30), (4, 1, 50), (5, 1, 10), (6, 1, 25), (7, 1, -5), (8, 1, 1000), (9, 1, 333), (10, 1, 777),
  (4, 2, 40), (1, 3, 10), (11, 4, 12);
